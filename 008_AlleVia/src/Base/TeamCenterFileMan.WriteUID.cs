/*
 * Writes a UID's values into a Solid Edge file's property sets through the
 * SolidEdge.FileProperties COM object. With mfk set, each UID field goes to the property found by
 * GetFieldMap. If the item type also has MFK names, each MFK attribute is written as well, and
 * missing custom properties are added. With no MFK names, the item type is first stored as a
 * custom property and failures are logged. With mfk off, ItemID, RevID and ItemName go into
 * ProjectInformation, followed by the item type.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using AlleVia.SMAP.Base;

namespace AlleVia.Base
{
	public partial class TeamCenterFileMan : ManagedFileMan
	{
		protected override void WriteUID(string strFile, ManagedFileMan.UID ui)
		{
			if (mfk)
			{
				// A null or empty result selects the else branch, which writes the mapped fields
				// only.
				string[] mfkNames = MFKNames(ui.ItemType);
				if (mfkNames != null && mfkNames.Length != 0)
				{
					// This call sits outside the try, so an exception here reaches the caller of
					// WriteUID.
					Hashtable mfkMap = GetMFKMap(mfkNames, strFile);
					try
					{
						Hashtable map = GetFieldMap(strFile);
						dynamic fileProps = Interaction.CreateObject("SolidEdge.FileProperties");
						// The read-only flag is cleared before the file is opened, so that Save
						// can write the changes back.
						FileServer.ClearReadOnly(strFile);
						fileProps.Open(strFile, false);
						foreach (ManagedFileMan.UID_FIELD key in map.Keys)
						{
							ManagedFileMan.PROP_ID propId = (ManagedFileMan.PROP_ID)map[key];
							dynamic propSet = GetPropSet(fileProps, propId.PropSet);
							dynamic prop = null;
							try
							{
								// A positive PropID selects the property by number; zero or below
								// looks it up by PropName instead.
								if (propId.PropID > 0)
								{
									prop = propSet.PropertyByID[Convert.ToInt32(propId.PropID)];
								}
								else
								{
									prop = propSet[propId.PropName];
								}
								// A failure on one field is swallowed, so the remaining fields are
								// still written, and the finally still releases the property.
								prop.Value = ui.GetField(key);
							}
							catch (Exception)
							{
							}
							finally
							{
								if (prop != null)
								{
									Marshal.ReleaseComObject(prop);
								}
							}
							Marshal.ReleaseComObject(propSet);
						}
						// Index i pairs mfkNames[i] with row i of MFKAttributes, whose column 1
						// holds the value to write.
						for (int i = 0; i <= mfkNames.Length - 1; i++)
						{
							ManagedFileMan.PROP_ID mfkPropId = (ManagedFileMan.PROP_ID)mfkMap[mfkNames[i]];
							dynamic mfkPropSet = GetPropSet(fileProps, mfkPropId.PropSet);
							dynamic mfkProp;
							// Custom properties and those without an ID are looked up by name, and
							// the property is added if the lookup throws.
							if (mfkPropId.PropSet != "Custom" && mfkPropId.PropID > 0)
							{
								mfkProp = mfkPropSet.PropertyByID[mfkPropId.PropID];
								mfkProp.Value = ui.MFKAttributes[i, 1];
							}
							else
							{
								try
								{
									mfkProp = mfkPropSet[mfkPropId.PropName];
									mfkProp.Value = ui.MFKAttributes[i, 1];
								}
								catch (Exception)
								{
									mfkProp = mfkPropSet.Add(mfkPropId.PropName, ui.MFKAttributes[i, 1]);
								}
							}
							Marshal.ReleaseComObject(mfkProp);
							Marshal.ReleaseComObject(mfkPropSet);
						}
						// Any exception in this block skips Save and is ignored without logging.
						fileProps.Save();
						fileProps.Close();
						Marshal.ReleaseComObject(fileProps);
					}
					catch (Exception)
					{
					}
				}
				else
				{
					try
					{
						// The item type is written before the fields, and a failure here is logged
						// without stopping the field writes.
						PutItemTypeAsCustomProp(strFile, ui.ItemType, "", "", "");
					}
					catch (Exception exception)
					{
						BaseFileMan.Log("TeamCenter:Exception [" + exception.ToString() + "]", EventLogEntryType.Error, 2);
					}
					try
					{
						Hashtable fieldMap = GetFieldMap(strFile);
						dynamic fileProps = Interaction.CreateObject("SolidEdge.FileProperties");
						FileServer.ClearReadOnly(strFile);
						fileProps.Open(strFile, false);
						foreach (ManagedFileMan.UID_FIELD key2 in fieldMap.Keys)
						{
							ManagedFileMan.PROP_ID propId = (ManagedFileMan.PROP_ID)fieldMap[key2];
							dynamic propSet = GetPropSet(fileProps, propId.PropSet);
							dynamic prop = null;
							try
							{
								if (propId.PropID > 0)
								{
									prop = propSet.PropertyByID[Convert.ToInt32(propId.PropID)];
								}
								else
								{
									prop = propSet[propId.PropName];
								}
								prop.Value = ui.GetField(key2);
							}
							catch (Exception)
							{
							}
							finally
							{
								if (prop != null)
								{
									Marshal.ReleaseComObject(prop);
								}
							}
							Marshal.ReleaseComObject(propSet);
						}
						fileProps.Save();
						fileProps.Close();
						Marshal.ReleaseComObject(fileProps);
					}
					catch (Exception exception2)
					{
						BaseFileMan.Log("TeamCenter:Exception [" + exception2.ToString() + "]", EventLogEntryType.Error, 2);
					}
				}
			}
			else
			{
				dynamic fileProps = Interaction.CreateObject("SolidEdge.FileProperties");
				try
				{
					FileServer.ClearReadOnly(strFile);
					fileProps.Open(strFile, false);
					// Without mfk, three fixed IDs in ProjectInformation receive the item ID,
					// revision and name.
					dynamic projectInfo = fileProps["ProjectInformation"];
					dynamic itemIdProp = projectInfo.PropertyByID[2]; // ProjectInformation PropSet ID #2
					itemIdProp.Value = ui.ItemID;
					Marshal.ReleaseComObject(itemIdProp);
					itemIdProp = null;
					dynamic revIdProp = projectInfo.PropertyByID[3]; // ProjectInformation PropSet ID #3
					revIdProp.Value = ui.RevID;
					Marshal.ReleaseComObject(revIdProp);
					revIdProp = null;
					dynamic itemNameProp = projectInfo.PropertyByID[4]; // ProjectInformation PropSet ID #4
					itemNameProp.Value = ui.ItemName;
					Marshal.ReleaseComObject(itemNameProp);
					itemNameProp = null;
					Marshal.ReleaseComObject(projectInfo);
					projectInfo = null;
					fileProps.Save();
					fileProps.Close();
				}
				catch (Exception)
				{
				}
				finally
				{
					// Release runs even when Open, a property write or Save throws.
					Marshal.ReleaseComObject(fileProps);
					fileProps = null;
				}
				try
				{
					// The item type is written only after the file has been saved and closed, and
					// its errors are ignored.
					PutItemTypeAsCustomProp(strFile, ui.ItemType, "", "", "");
				}
				catch (Exception)
				{
				}
			}
		}
	}
}
