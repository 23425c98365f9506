/*
 * Blanks the identifier properties stored in a Solid Edge file and removes the file's entry from
 * htUIDCache. ClearUID takes one of two paths depending on mfk: one blanks every property listed
 * by GetFieldMap, the other blanks fixed property IDs 2, 3 and 4 of property set 5 plus the custom
 * "Dataset Name". Both paths clear the file's read-only flag, open it through the FileProperties
 * COM object, save, close and release the COM objects they obtain. With bKeepProjName set, the
 * property configured to hold the part name keeps its value.
 */
namespace AlleVia.Base
{
    using System;
    using System.Runtime.InteropServices;
    using System.Collections;
    using AlleVia.SMAP.Base;
    using Cad = AlleVia.SMAP.Base.Cad;
    using System.Diagnostics;
    using System.Runtime.CompilerServices;
    using Microsoft.CSharp.RuntimeBinder;
    using Microsoft.VisualBasic;
    using AlleVia.Common.Streams;

    /////////////////////////////////<summary>
    /////////////////////////////////SSM=SPM=Team Center File Management
    /////////////////////////////////</summary>
    public partial class TeamCenterFileMan : ManagedFileMan
    {
        public override void ClearUID(UriPath tcp, bool bKeepProjName = false)
        {
            if (mfk)
            {
                // The cache entry is removed before the try block, so it is gone even if opening
                // or saving the file later throws.
                htUIDCache.Remove(tcp.ToString());
                try
                {
                    Hashtable map = GetFieldMap(tcp.strLocalPath);

                    dynamic Props = Interaction.CreateObject("SolidEdge.FileProperties");
                    // Clearing the read-only attribute first lets the later Save write to the
                    // file.
                    FileServer.ClearReadOnly(tcp.strLocalPath);
                    Props.Open(tcp.strLocalPath, false);

                    foreach (UID_FIELD key in map.Keys)
                    {
                        PROP_ID PropID = (PROP_ID)map[key];
                        // Only the ItemID field can be kept, and only when its mapped property
                        // matches the configured part-name target by name (case-insensitive) or,
                        // for Custom, by exact set and name.
                        if (bKeepProjName && key == UID_FIELD.ItemID)
                        {
                            if (Settings.WritePartNameIn == Settings.EWritePartNameIn.SpecificStandard)
                            {
                                // Setting values at or above CADPropsStartID select a CAD-specific
                                // property; lower values are cast to FILE_ID and select a standard
                                // property.
                                if (Settings.WritePartNameInStandard >= General.CADPropsStartID)
                                {
                                    if (Cad.BaseCad.GetCadName(General.GetCADID(Settings.WritePartNameInStandard)).Equals(PropID.PropName, StringComparison.InvariantCultureIgnoreCase))
                                        continue;
                                }
                                else
                                    if (Cad.BaseCad.GetStdName((FILE_ID)Settings.WritePartNameInStandard).Equals(PropID.PropName, StringComparison.InvariantCultureIgnoreCase))
                                        continue;
                            }
                            else if (Settings.WritePartNameIn == Settings.EWritePartNameIn.Custom && PropID.PropSet == "Custom" && PropID.PropName == Settings.WritePartNameInCustom)
                            {
                                continue;
                            }
                        }

                        dynamic PropertySet = GetPropSet(Props, PropID.PropSet);
                        dynamic Value = null;
                        try
                        {
                            // A positive PropID selects the property by numeric ID; zero or
                            // negative falls back to lookup by PropName.
                            if (PropID.PropID > 0)
                                Value = PropertySet.PropertyByID[Convert.ToInt32(PropID.PropID)];
                            else
                                Value = PropertySet[PropID.PropName];

                            // A failure on one property is swallowed, so a missing property does
                            // not stop the remaining fields from being blanked; Value is released
                            // in the finally block either way.
                            Value.Value = "";
                        }
                        catch (Exception)
                        {
                        }
                        finally
                        {
                            if (Value != null)
                                Marshal.ReleaseComObject(Value);
                        }
                        // GetPropSet is called once per key, so each returned set is released
                        // inside the loop.
                        Marshal.ReleaseComObject(PropertySet);

                    }
                    Props.Save();
                    Props.Close();
                    Marshal.ReleaseComObject(Props);
                }
                catch (Exception e)
                {
                    // Any failure outside the per-property handler, including Save, is only
                    // logged, and the file may then be left unsaved.
                    AlleVia.SMAP.Base.BaseFileMan.Log("TeamCenter:Exception [" + e.ToString() + "]", EventLogEntryType.Error, 2);
                }
            }
            else
            {
                htUIDCache.Remove(tcp.ToString());
                dynamic Props = Interaction.CreateObject("SolidEdge.FileProperties");
                try
                {
                    FileServer.ClearReadOnly(tcp.strLocalPath);
                    Props.Open(tcp.strLocalPath, false);
                    // This path addresses property set 5 by index and its properties 2, 3 and 4 by
                    // numeric ID instead of using a field map.
                    dynamic PropertySet = Props[5];
                    dynamic Value = PropertySet.PropertyByID[2];
                    Value.Value = "";
                    Marshal.ReleaseComObject(Value);
                    Value = null;
                    Value = PropertySet.PropertyByID[3];
                    Value.Value = "";
                    Marshal.ReleaseComObject(Value);
                    Value = null;
                    // ID 4 is kept only when all three conditions hold; for example, with
                    // CADPropsStartID at 100, a WritePartNameInStandard of 104 leaves it
                    // untouched.
                    if (!(bKeepProjName && Settings.WritePartNameIn == Settings.EWritePartNameIn.SpecificStandard && Settings.WritePartNameInStandard == General.CADPropsStartID + 4))
                    {
                        Value = PropertySet.PropertyByID[4];
                        Value.Value = "";
                        Marshal.ReleaseComObject(Value);
                        Value = null;
                    }
                    Marshal.ReleaseComObject(PropertySet);
                    PropertySet = null;
                    try
                    {
                        // The Custom set is handled in its own try block so that a missing set or
                        // property does not prevent the Save below.
                        PropertySet = Props["Custom"];
                        if (PropertySet != null)
                        {
                            try
                            {
                                dynamic Value1;
                                Value1 = PropertySet["Dataset Name"];
                                if (Value1 != null)
                                {
                                    Value1.Value = "";
                                }

                                Marshal.ReleaseComObject(Value1);
                                Value1 = null;
                            }
                            catch (Exception)
                            {
                            }
                        }

                        Marshal.ReleaseComObject(PropertySet);
                        PropertySet = null;
                    }
                    catch (Exception)
                    {
                    }

                    // Save runs before Close so the blanked values are written to the file.
                    Props.Save();
                    Props.Close();
                }
                catch (Exception)
                {
                }
                finally
                {
                    // Props is released in finally even when opening or saving fails; errors on
                    // this path are discarded without logging.
                    Marshal.ReleaseComObject(Props);
                    Props = null;
                }
            }
        }
    }
}
