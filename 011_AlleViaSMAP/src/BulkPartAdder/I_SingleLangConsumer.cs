using System.Linq;

namespace AlleVia.SMAP.BulkPartAdder
{
  /// <summary>
  /// Implemented by views that bind to a single-language edit report and push its entries back into
  /// the data.
  /// </summary>
  public interface I_SingleLangConsumer
  {
    /// <summary>
    /// Set before calling UpdateReport or RebindReport, which both read from it.
    /// </summary>
    SingleLangEditReport Report { get; set; }
    // apply data from report entries
    // onPrev: load prev? load next
    // return: data changed
    bool UpdateReport(bool onPrev);
    /// <summary>
    /// called when report is populated outside specific data update loop
    /// like autofill
    /// </summary>
    void RebindReport();
  }
}
