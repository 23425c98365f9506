using AlleVia.SMAP.Base;
using AlleVia.SMAP.PartEditor;

namespace AlleVia.SMAP.BulkPartAdder
{
  /// <summary>
  /// gets mapped over xl source fields
  /// </summary>
  public enum InputMappingType
  {
    None = 0,
    FamilyOfParts = 1,
    WorkSheet = 2,
    SwConfiguration = 3,
    IPart = 4,
    ContentCenter = 5,
    /// <summary>
    /// Negative values mark modes that work on existing data rather than reading a mapped source.
    /// </summary>
    ExtendExisting = -3,
    AddExisting = -4
  }

}
