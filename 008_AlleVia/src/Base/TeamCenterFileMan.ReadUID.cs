/*
 * Reads a file's identity fields from Solid Edge file properties into the UID passed by reference.
 * When mfk is set, GetFieldMap pairs each UID_FIELD with a property set and either a numeric ID or
 * a name, and each value found goes through SetField. A second pass then reads the names from
 * MFKNames into MFKAttributes. Otherwise fixed ProjectInformation IDs and one Custom property fill
 * ItemID, RevID, ItemName and ItemType. Properties that cannot be read are skipped silently.
 */
using AlleVia.SMAP.Base;


using SolidEdge.Framework.Interop;
using System.Diagnostics;
using System;
using static System.Convert;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic;
namespace AlleVia.Base
{
	public partial class TeamCenterFileMan : ManagedFileMan
	{
		#region Public Methods

		public override void ReadUID(string strFile, ref ManagedFileMan.UID ui)
		{
			if (mfk)
			{
				#region Get Native Properties
				dynamic prop = Interaction.CreateObject("SolidEdge.FileProperties", "");

				System.Collections.Hashtable htiFields = GetFieldMap(strFile);
				prop.Open(strFile, true);
				foreach (ManagedFileMan.UID_FIELD uif in htiFields.Keys)
				{
					ManagedFileMan.PROP_ID SEP = (ManagedFileMan.PROP_ID)htiFields[uif];

					dynamic mPropSet = (dynamic)GetPropSet(prop, SEP.PropSet);
					dynamic mProp = null;
					try
					{
						// A PropID above zero selects lookup by ID; zero or less falls back to the
						// property name.
						mProp = (SEP.PropID > 0) ? mPropSet.PropertyByID[SEP.PropID] : mPropSet[SEP.PropName];
						ui.SetField(uif, Convert.ToString(mProp.Value));
					}
					catch (Exception e) { }
					finally
					{
						// Releasing in finally frees the property even when reading its value
						// throws.
						if (mProp != null) Marshal.ReleaseComObject(mProp);
					}
					Marshal.ReleaseComObject(mPropSet);
				}
				prop.Close();
				Marshal.ReleaseComObject(prop);
				#endregion

				#region Get MFK values
				// This runs after the first pass, so an ItemType set there by SetField decides
				// which names are read.
				string[] strMFKNames = MFKNames(ui.ItemType);
				System.Collections.Hashtable htiMFK = null;
				if (strMFKNames != null && strMFKNames.Length > 0)
				{
					htiMFK = GetMFKMap(strMFKNames, strFile);
				}
				prop = Interaction.CreateObject("SolidEdge.FileProperties", "");
				prop.Open(strFile, true);
				if (htiMFK != null)
				{
					// Row j holds name j in column 0 and its value in column 1, so three names
					// give a 3 by 2 array; a value whose read fails stays null.
					ui.MFKAttributes = (string[,])Array.CreateInstance(typeof(String), strMFKNames.Length, 2);
					try
					{


						for (int j = 0; j <= strMFKNames.Length - 1; j++)
						{
							ui.MFKAttributes[j, 0] = strMFKNames[j];
							PROP_ID SEP = (PROP_ID)htiMFK[strMFKNames[j]];
							dynamic mPropSet = GetPropSet(prop, SEP.PropSet);
							dynamic mProp = null;
							try
							{
								mProp = (SEP.PropID > 0) ? mPropSet.PropertyByID[ToInt32(SEP.PropID)] : mPropSet[SEP.PropName];
								ui.MFKAttributes[j, 1] = Convert.ToString(mProp.Value);
							}
							catch (Exception e) { }
							finally
							{
								if (mProp != null) Marshal.ReleaseComObject(mProp);
							}

							Marshal.ReleaseComObject(mPropSet);
						}

					}
					catch (Exception e)
					{
						// A failure outside a single property read ends the loop and leaves the
						// later rows empty.
						BaseFileMan.Log("TeamCenter:Exception [" + e.ToString() + "]", EventLogEntryType.Error, 2);
					}
				}
				#endregion

				prop.Close();
				Marshal.ReleaseComObject(prop);

			}
			else
			{
				#region native
				// Not a managed file - May have UID/Revision Stored as Native Properties
				try
				{
					dynamic prop = Interaction.CreateObject("SolidEdge.FileProperties", "");
					prop.Open(strFile, false);

					dynamic mPropSet = prop["ProjectInformation"];

					// ProjectInformation IDs 2, 3 and 4 become ItemID, RevID and ItemName; an
					// exception at any step skips everything after it.
					dynamic mProp = mPropSet.PropertyByID[2];
					ui.ItemID = mProp.Value;
					Marshal.ReleaseComObject(mProp);
					mProp = null;

					mProp = mPropSet.PropertyByID[3];
					ui.RevID = mProp.Value;
					Marshal.ReleaseComObject(mProp);
					mProp = null;

					mProp = mPropSet.PropertyByID[4];
					ui.ItemName = mProp.Value;
					Marshal.ReleaseComObject(mProp);
					mProp = null;

					Marshal.ReleaseComObject(mPropSet);
					mPropSet = null;

					mPropSet = prop["Custom"];

					try
					{
						// The Custom property named by storage entry 0 gives ItemType, and its
						// absence is ignored.
						mProp = mPropSet[GetPropertyStorage(0).PropName];
						if (mProp != null)
						{
							ui.ItemType = mProp.Value;
						}

						Marshal.ReleaseComObject(mProp);
						mProp = null;
					}
					catch (Exception ex)
					{
					}


					Marshal.ReleaseComObject(mPropSet);
					mPropSet = null;

					prop.Close();
					Marshal.ReleaseComObject(prop);
					prop = null;
				}
				catch (Exception ex) { }
				#endregion
			}
		}
		#endregion
	}

}
