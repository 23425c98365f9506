/*
 * Maps each supported UID_FIELD to the PROP_ID that places its value among a file's properties:
 * the item type and the two pattern fields in the Custom set, and the item name, ID and revision
 * in ProjectInformation.
 */
using SolidEdge.PropAuto.Interop;
using System;

#nullable disable
namespace AlleVia.Base;

public partial class TeamCenterFileMan : ManagedFileMan
{
  protected override ManagedFileMan.PROP_ID GetPropertyStorage(
    ManagedFileMan.UID_FIELD uif)
  {
    switch (uif)
    {
      case ManagedFileMan.UID_FIELD.ItemType:
        return new ManagedFileMan.PROP_ID("Custom", "0", "Teamcenter Item Type");
      case ManagedFileMan.UID_FIELD.ItemPattern:
        return new ManagedFileMan.PROP_ID("Custom", "0", "Item ID Pattern");
      case ManagedFileMan.UID_FIELD.RevIDPattern:
        return new ManagedFileMan.PROP_ID("Custom", "0", "Revision Pattern");
      case ManagedFileMan.UID_FIELD.ItemName:
        // These three entries pair with SolidEdge summary-info IDs (author, title, subject)
        // instead of the "0" that the Custom entries use.
        return new ManagedFileMan.PROP_ID("ProjectInformation", PropertyIDs.igSumInfoAuthor, "Project Name");
      case ManagedFileMan.UID_FIELD.ItemID:
        return new ManagedFileMan.PROP_ID("ProjectInformation", PropertyIDs.igSumInfoTitle, "Document Number");
      case ManagedFileMan.UID_FIELD.RevID:
        return new ManagedFileMan.PROP_ID("ProjectInformation", PropertyIDs.igSumInfoSubject, "Revision");
      // Any other field value throws NotSupportedException, with the field's name as the message.
      default:
        throw new NotSupportedException(uif.ToString());
    }
  }
}
