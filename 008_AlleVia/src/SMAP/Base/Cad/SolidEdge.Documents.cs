/*
 * Wraps a Solid Edge session behind the BaseCad operations: connecting to or starting the
 * application, closing, saving and activating documents, reading variables, model extents and unit
 * conversions, and opening files in the application or a viewer. Most members reach Solid Edge
 * through oUnicad, either through its helper calls or by casting oUnicad.CADAppCOMObject to the
 * Solid Edge Application. Close operations set bIgnoreAfterClose for the length of the close and
 * clear it in finally. When a DisplayAlerts argument other than CADApp is given, the alert setting
 * is forced for the call and then set back to true. Many methods swallow exceptions and return "",
 * 0 or false instead.
 */
using System;
using System.Collections.Specialized;
using SolidEdge.Framework.Interop;
using SolidEdge.Part.Interop;
using System.Runtime.InteropServices;
using System.Text;
using System.Diagnostics;
using AlleVia.SMAP.Base.Unicad;
using SolidEdge.Part;
using SolidEdge.FrameworkSupport.Interop;
using SolidEdge.Geometry.Interop;
using SolidEdge.Assembly.Interop;
using SolidEdge.Draft.Interop;
using System.Collections.Generic;

namespace AlleVia.SMAP.Base.Cad
{
	public partial class SolidEdge : BaseCad
	{
        #region "Private methods"
        /// <summary>
        /// Returns the full name of item i of the active select set. A Reference is first unwrapped
        /// to the object it points at. Any COM or cast failure gives "".
        /// </summary>
        private string GetSelectedOccurrenceFullName(int i)
        {
            try
            {
                if (((Application)oUnicad.CADAppCOMObject).ActiveSelectSet.Item(i) is Reference)
                    return SEObjectFunctions.GetObjectFullName(((Reference)((Application)oUnicad.CADAppCOMObject).ActiveSelectSet.Item(i)).Object);
                else
                    return SEObjectFunctions.GetObjectFullName(((Application)oUnicad.CADAppCOMObject).ActiveSelectSet.Item(i));
            }
            catch (Exception)
            {
            }
            return "";
        }

		/// <summary>
		/// Нкходит новое уникальное имя экземпляра по его базовому начивержу
		/// </summary>
		/// <param name="sValue">базовое имя</param>
		/// <param name="clOccsKeys">coллекция уникальных имён имён</param>
		/// <param name="counter">порядковый номер в списке имён данного типа</param>
		private static void ProposeNewOccName(string sValue, Microsoft.VisualBasic.Collection clOccsKeys, ref long counter)
		{
			// The loop increments counter before the first check, so the smallest suffix tried is
			// counter+1. Keys are upper-cased, so names that differ only in case count as taken.
			// Example: sValue "Bolt", counter 0, key "BOLT :1" present: counter becomes 2 and
			// "Bolt :2" is added under key "BOLT :2".
			do
			{
				counter++;
			} while (clOccsKeys.Contains(Microsoft.VisualBasic.Strings.UCase(sValue + " :" + Convert.ToString(counter))));
			// The value keeps the caller's casing while the key is upper-cased. counter is left at
			// the number used, so the next call continues from there.
			clOccsKeys.Add(sValue + " :" + Convert.ToString(counter), Microsoft.VisualBasic.Strings.UCase(sValue + " :" + Convert.ToString(counter)), null, null);
		}
        /// <summary>
        /// Получает соответствующие имена деталей и подсборок из документа дравфта
        /// </summary>
        /// <param name="draftdoc">Обьект документа драфта</param>
        /// <param name="Occurs">Мапированные коллекции</param>
        private void locVUGetLinks(DraftDocument draftdoc, Microsoft.VisualBasic.Collection Occurs)
        {
            // Every model link of the draft feeds the same Occurs collection, so names from all
            // links accumulate in a single list.
            ModelLink oLink = null;
            foreach (var oobLink in draftdoc.ModelLinks)
            {
                oLink = (ModelLink)oobLink;
                locAddAllOccs(ref oLink, ref Occurs);
            }
            oLink = null;
        }
        /// <summary>
        /// Рекурсивная функция. Мапит все имена с модели документа драфта в коллекцию имён
        /// </summary>
        /// <param name="oLink">мапируемые данные</param>
        /// <param name="clList">Коллекция всех полученных имён</param>
        private void locAddAllOccs(ref ModelLink oLink, ref Microsoft.VisualBasic.Collection clList)
        {
            object oOccs = null;
            object oModel = null;
            try
            {
                // If the linked model cannot be reached, the link's own file name is added without
                // a key and the method stops.
                oModel = oLink.ModelDocument;
            }
            catch (Exception)
            {
                // Entries added without a key are not seen by the Contains checks below, so this
                // name can be added more than once.
                clList.Add(oLink.FileName, null, null, null);
                return;
            }
            try
            {
                // When the model's occurrences cannot be read, nothing is added for this link.
                oOccs = SEObjectFunctions.GetDocumentOccurrences(oModel);
            }
            catch (Exception)
            {
                return;
            }
            // Only an Occurrences collection is walked; a part model yields some other object and
            // adds nothing here.
            if (oOccs is Occurrences)
            {
                foreach (Occurrence occ in (Occurrences)oOccs)
                    if (!clList.Contains(occ.OccurrenceFileName))
                    {
                        // The file name is both value and key, so each occurrence file appears
                        // once however often it is placed. Subassemblies are expanded only the
                        // first time their file is met.
                        clList.Add(occ.OccurrenceFileName, occ.OccurrenceFileName);
                        if (occ.Subassembly)
                            SEObjectFunctions.MakeListOfAllSubOcc(occ.SubOccurrences, ref clList);
                    }
            }
        }
        /// <summary>
        /// Follows a path of occurrence indexes stored as strings, one level per entry. Returns
        /// true only when every level was resolved. oOcc receives the last occurrence reached, and
        /// oOccs is left at the collection it was taken from.
        /// </summary>
        private bool locGetOccFromOccPath(StringCollection clOccPath, ref object oOccs, ref object oOcc)
        {
            int i = 0;
            if (oOccs is Occurrences)
            {
                // Example: path ["2","1"] takes Item(2), moves oOccs into its occurrences, then
                // takes Item(1); the loop ends with i = 2, which equals Count, so the result is
                // true.
                for (i = 0; i <= clOccPath.Count - 1; i++)
                {
                    try
                    {
                        oOcc = ((Occurrences)oOccs).Item(Convert.ToInt32(clOccPath[i]));
                        // No descent after the last entry, so the final occurrence's children are
                        // never requested.
                        if (i != clOccPath.Count - 1)
                            oOccs = SEObjectFunctions.GetDocumentOccurrences(oOcc);
                    }
                    catch (System.Exception e1)
                    {
                        // Breaking leaves i below Count, which makes the result false. An empty
                        // path, or oOccs not being Occurrences, leaves i at 0, so the result is
                        // true only for an empty path.
                        break;
                    }
                }
            }
            return i == clOccPath.Count;
        }
        #endregion

        #region "Public methods"
        /// <summary>
        /// Tries to attach to a running instance first and creates one only if that fails; in that
        /// case the result is the creation result.
        /// </summary>
        public override bool Connect(bool runAsProcess = false)
        {
            bool result = true;
            if (!oUnicad.ConnectToCADApplication(true))
                result = oUnicad.CreateCADApplication(runAsProcess);
            // Timeouts are set whether or not the connection succeeded; both get 3,600,000.
            SetTimeouts(Convert.ToInt64(3600 * 1000), Convert.ToInt64(3600 * 1000));
            return result;

        }
        /// <summary>
        /// Probes the connection. On any failure it kills the first process named "Edge", with
        /// waits around the kill. It does not reconnect afterwards.
        /// </summary>
        public override void EnsureConnect()
        {
            try
            {
                CAD_Get_Object();
                oUnicad.CADAppVisible = true;
            }
            catch
            {
                var procs = System.Diagnostics.Process.GetProcessesByName("Edge");
                if (procs.Length > 0)
                {
                    Utils.MagicWaitFor("Edge", 0.1);
                    System.Threading.Thread.Sleep(1000);
                    procs[0].Kill();
                    Utils.MagicWaitFor("Edge", 0.1);
                    System.Threading.Thread.Sleep(1500);
                }
            }

        }
        /// <summary>
        /// Attaches to a running instance only; unlike Connect, it never creates one.
        /// </summary>
        public override bool CAD_Get_Object()
        {
            bool result = oUnicad.ConnectToCADApplication(true);
            SetTimeouts(Convert.ToInt64(3600 * 1000), Convert.ToInt64(3600 * 1000));
            Utils.MagicWaitFor("Edge", 0.1);
            return result;
        }
        public override void CAD_Create_Object()
        {
            oUnicad.CreateCADApplication(false);
            SetTimeouts(Convert.ToInt64(3600 * 1000), Convert.ToInt64(3600 * 1000));
        }
        /// <summary>
        /// Reads a variable from the document that owns the first selected item. Only variable and
        /// Dimension entries give a value; any other type, a missing name or an empty selection
        /// gives "".
        /// </summary>
        public override string GetVariable(string sName)
        {
            object oDocument = null;
            try
            {
                oDocument = SEObjectFunctions.GetObjectDocument(((Application)oUnicad.CADAppCOMObject).ActiveSelectSet.Item(1));
                var v = SEObjectFunctions.GetDocumentVariables(oDocument).Item(sName);
                if (v is variable)
                    return Convert.ToString(((variable)SEObjectFunctions.GetDocumentVariables(oDocument).Item(sName)).Value);
                else if (v is Dimension)
                    return Convert.ToString(((Dimension)SEObjectFunctions.GetDocumentVariables(oDocument).Item(sName)).Value);
                return "";
            }
            catch (System.Exception e1)
            {
                return "";
            }
            finally
            {
                // The document object obtained here is released in finally, on both success and
                // failure.
                if (oDocument != null)
                    AlleVia.SMAP.Base.General.ReleaseComObject(oDocument);
            }
        }
        /// <summary>
        /// eDisplayAlerts set to CADApp keeps the application's own alert setting; Enable turns
        /// alerts on and any other value turns them off for the close.
        /// </summary>
        public override void ActDocClose(bool bSaveChanges, DisplayAlerts eDisplayAlerts)
        {
            try
            {
                if (eDisplayAlerts != DisplayAlerts.CADApp)
                    oUnicad.CADAppDisplayAlerts = (eDisplayAlerts == DisplayAlerts.Enable);
                // Raised only for the duration of the close; the finally block clears it again
                // even if the close throws.
                bIgnoreAfterClose = true;
                oUnicad.CloseTopLevelDocument(oUnicad.ActiveDocument, oUnicad.CADAppDisplayAlerts, bSaveChanges);
                Utils.Sleep(800);
				Utils.MagicWaitFor("edge", 1);
                if (eDisplayAlerts != DisplayAlerts.CADApp)
                    oUnicad.CADAppDisplayAlerts = true;
                bIgnoreAfterClose = false;
                // Runs after the flag is cleared and after the waits, so it sees the document list
                // once the close has settled.
                locOnAfterDocumentClose();
            }
			catch (UnauthorizedAccessException)
			{
				// An access error is reported for the active document's name and followed by the
				// same waits. Other exceptions propagate to the caller.
				ErrorUnauth(ActDocFullName);
				Utils.Sleep(800);
				Utils.MagicWaitFor("edge", 1);
			}
			finally
            {
                bIgnoreAfterClose = false;
            }
        }
        /// <summary>
        /// Writes the X, Y and Z extents of body indexModel of the active part or sheet metal
        /// document into rng[0..2]; rng must hold at least three elements. With no documents, or
        /// another document type, rng is left untouched.
        /// </summary>
        public override void ActDocGetRange(int indexModel, ref double[] rng)
        {
            if (oUnicad.CADAppDocumentsCount == 0)
                return;
            Body oBody = null;
            if (oUnicad.ActiveDocument is PartDocument)
                oBody = (Body)((PartDocument)(oUnicad.ActiveDocument)).Models.Item(indexModel).Body;
            else if (oUnicad.ActiveDocument is SheetMetalDocument)
                oBody = (Body)((SheetMetalDocument)oUnicad.ActiveDocument).Models.Item(indexModel).Body;

            Array minPoints = Array.CreateInstance(typeof(double), 3);
            Array maxPoints = Array.CreateInstance(typeof(double), 3);
            if (oBody != null)
            {
                try
                {
                    // Example: min (0, 0, 0) and max (0.1, 0.05, 0.02) give rng = {0.1, 0.05,
                    // 0.02}. A failure here is swallowed and may leave rng partly written.
                    oBody.GetRange(ref minPoints, ref maxPoints);
                    // Each range is the max extent minus the min extent, kept as a double so
                    // sub-unit sizes are preserved.
                    rng[0] = Convert.ToDouble(maxPoints.GetValue(0)) - Convert.ToDouble(minPoints.GetValue(0));
                    rng[1] = Convert.ToDouble(maxPoints.GetValue(1)) - Convert.ToDouble(minPoints.GetValue(1));
                    rng[2] = Convert.ToDouble(maxPoints.GetValue(2)) - Convert.ToDouble(minPoints.GetValue(2));
                }
                catch (System.Exception e1)
                {
                }
            }
        }
        /// <summary>
        /// Works like ActDocGetRange, but the body comes from the document of select set item
        /// SelSetINdex rather than from the active document.
        /// </summary>
        public override void SelectSetDocGetRange(int SelSetINdex, int indexModel, ref double[] rng)
        {
            if (oUnicad.CADAppDocumentsCount == 0)
                return;
            // An index above the select set size returns early, leaving rng unchanged.
            if (oUnicad.SelectSetCount(oUnicad.ActiveDocument) < SelSetINdex)
                return;
            object oDocument = null;
            try
            {
                // A failure to resolve the item's document leaves oDocument null, so the method
                // returns without touching rng.
                oDocument = SEObjectFunctions.GetObjectDocument(((SolidEdgeDocument)oUnicad.ActiveDocument).SelectSet.Item(SelSetINdex));
            }
            catch (System.Exception e1)
            {
            }
            // The range is read from the selected item's document model indexModel.
            if (oDocument == null)
                return;
            Body oBody = null;
            if (oDocument is PartDocument)
                oBody = (Body)((PartDocument)oDocument).Models.Item(indexModel).Body;
            else if (oDocument is SheetMetalDocument)
                oBody = (Body)((SheetMetalDocument)oDocument).Models.Item(indexModel).Body;
            Array minPoints = Array.CreateInstance(typeof(double), 3);
            Array maxPoints = Array.CreateInstance(typeof(double), 3);
            if (oBody != null)
            {
                try
                {
                    oBody.GetRange(ref minPoints, ref maxPoints);
                    rng[0] = Convert.ToDouble(maxPoints.GetValue(0)) - Convert.ToDouble(minPoints.GetValue(0));
                    rng[1] = Convert.ToDouble(maxPoints.GetValue(1)) - Convert.ToDouble(minPoints.GetValue(1));
                    rng[2] = Convert.ToDouble(maxPoints.GetValue(2)) - Convert.ToDouble(minPoints.GetValue(2));
                }
                catch (System.Exception e1)
                {
                }
            }
        }
        /// <summary>
        /// Every exception from the save is swallowed, so the return value is the only success
        /// signal. It is true when the active document is no longer dirty afterwards.
        /// </summary>
        public override bool ActDocSave(DisplayAlerts eDisplayAlerts)
        {
            if (eDisplayAlerts != DisplayAlerts.CADApp)
                oUnicad.CADAppDisplayAlerts = (eDisplayAlerts == DisplayAlerts.Enable);
            try
            {
                // The 350 pauses on both sides of the save are kept around the COM call, and
                // ActDocSaveAs uses the same pattern.
                Utils.Sleep(350);
                oUnicad.SaveDocument(oUnicad.ActiveDocument, oUnicad.CADAppDisplayAlerts);
                Utils.Sleep(350);
            }
            catch (UnauthorizedAccessException)
            {
                ErrorUnauth(ActDocFullName);
            }
			catch (System.Exception)
			{ }

			if (eDisplayAlerts != DisplayAlerts.CADApp)
                oUnicad.CADAppDisplayAlerts = true;
            return !oUnicad.GetDocumentDirtyState(oUnicad.ActiveDocument);
        }
        /// <summary>
        /// Only access errors are caught and reported for the target name; any other exception
        /// reaches the caller before the alert setting is restored.
        /// </summary>
        public override void ActDocSaveAs(string sFileName, DisplayAlerts eDisplayAlerts)
        {
            if (eDisplayAlerts != DisplayAlerts.CADApp)
                oUnicad.CADAppDisplayAlerts = (eDisplayAlerts == DisplayAlerts.Enable);
            try
            {
                Utils.Sleep(350);
                oUnicad.SaveDocumentAs(oUnicad.ActiveDocument, sFileName, oUnicad.CADAppDisplayAlerts);
                Utils.Sleep(350);
            }
            catch (UnauthorizedAccessException)
            {
                ErrorUnauth(sFileName);
            }
            if (eDisplayAlerts != DisplayAlerts.CADApp)
                oUnicad.CADAppDisplayAlerts = true;
        }
        /// <summary>
        /// Index must not exceed the select set size. The result is the file name with the family
        /// part removed by GetFileNameWithoutFamily, and any failure gives "".
        /// </summary>
        public override string SelectSetOccName(int Index)
        {
            try
            {
                if (oUnicad.CADAppCOMObject != null
               && ((Application)oUnicad.CADAppCOMObject).Documents.Count != 0
               && Index <= ((Application)oUnicad.CADAppCOMObject).ActiveSelectSet.Count)
                {
                    // In a draft, the selected item is treated as a drawing view and its model
                    // link's file is named. Selecting anything else there fails the cast and
                    // yields "".
                    if (!(((Application)oUnicad.CADAppCOMObject).ActiveDocument is DraftDocument))
                    {
                        if (((Application)oUnicad.CADAppCOMObject).ActiveSelectSet.Item(Index) is Reference)

                            return oUnicad.GetFileNameWithoutFamily(
                            SEObjectFunctions.GetObjectFullName(((Reference)((Application)oUnicad.CADAppCOMObject).ActiveSelectSet.Item(Index)).Object)
                            );
                        else
                            return oUnicad.GetFileNameWithoutFamily(
                                SEObjectFunctions.GetObjectFullName(((Application)oUnicad.CADAppCOMObject).ActiveSelectSet.Item(Index))
                            );
                    }
                    else
                        return oUnicad.GetFileNameWithoutFamily(
                            ((ModelLink)((DrawingView)((Application)oUnicad.CADAppCOMObject).ActiveSelectSet.Item(Index)).ModelLink).FileName
                        );
                }
                else
                    return "";
            }
            catch (System.Exception e1)
            {
                return "";
            }
        }
        /// <summary>
        /// Examines the part behind the first selected occurrence. cnt carries a count or code that
        /// depends on checkOptions. If the selection is not an occurrence of a part document, the
        /// method returns false.
        /// </summary>
        public override bool CheckSelectSetFile(CheckSelectSetMode checkOptions, ref int cnt)
        {
            try
            {
				PartDocument pDoc = (PartDocument)((Occurrence)oUnicad.SelectSetGetItem(oUnicad.ActiveDocument, 1)[0]).OccurrenceDocument;
				cnt = 0;
				switch (checkOptions)
                {
					case CheckSelectSetMode.Captures:
						// Any captured relation counts as a pass; cnt holds the count.
						cnt = pDoc.CapturedRelationshipCount;
						// Any captured relation counts as a pass; cnt holds the count.
						if (cnt > 0)
							return true;
						else
							return false;
					case CheckSelectSetMode.LookUps:
						// Names are upper-cased into keys, so the lookups below ignore case. When
						// two names differ only in case, the first one is kept.
						StringDictionary sCoordSystemsDict = new StringDictionary();
                        foreach (CoordinateSystem coordSystem in pDoc.CoordinateSystems)
                        {
                            string sUCase = coordSystem.Name;
                            if (!String.IsNullOrEmpty(sUCase) && !sCoordSystemsDict.ContainsKey(sUCase.ToUpper()))
                                sCoordSystemsDict.Add(sUCase.ToUpper(), coordSystem.Name);
						}
						// Input/output points are checked as numbered pairs from 1 upward and must
						// be consecutive. Example: pairs 1, 2 and 4 stop at 3 with cnt = 2 and
						// return true. INPUT_POINT_2 without OUTPUT_POINT_2 returns false at once.
						for (int i = 1; i <= 1000; i++)
						{
							bool bHasInput = sCoordSystemsDict.ContainsKey("INPUT_POINT_" + i.ToString());
							bool bHasOutput = sCoordSystemsDict.ContainsKey("OUTPUT_POINT_" + i.ToString());
							if (bHasInput ^ bHasOutput)
								return false;
							else if (!bHasInput)
								break;
							cnt++;
						}
						return cnt > 0;
					case CheckSelectSetMode.CommonPath:
						// Only model 1 is checked, and the count is the number of its extruded
						// protrusions.
						cnt = pDoc.Models.Item(1).ExtrudedProtrusions.Count;
						if (cnt > 0)
							return true;
						else
							return false;
					case CheckSelectSetMode.Units:
						// Millimeters is the fallback when the document lists no length unit.
						UnitOfMeasureLengthReadoutConstants enumUnits = UnitOfMeasureLengthReadoutConstants.igMillimeters;
						UnitsOfMeasure oUnits = pDoc.UnitsOfMeasure;
						for (int i = 1; i <= oUnits.Count; i++)
						{
							if (oUnits.Item(i).Type == UnitTypeConstants.igUnitLength)
							{
								enumUnits = (UnitOfMeasureLengthReadoutConstants)oUnits.Item(i).Units;
								break;
							}
						}
						// The first length unit found decides the code: centimeters give 4,
						// millimeters 5, meters 3, inches 2, and feet or any other unit give 1.
						switch (enumUnits)
						{
							case UnitOfMeasureLengthReadoutConstants.igCentimeters:
								cnt = 4;
								break;
							case UnitOfMeasureLengthReadoutConstants.igMillimeters:
								cnt = 5;
								break;
							case UnitOfMeasureLengthReadoutConstants.igMeters:
								cnt = 3;
								break;
							case UnitOfMeasureLengthReadoutConstants.igFeet:
								cnt = 1;
								break;
							case UnitOfMeasureLengthReadoutConstants.igInches:
								cnt = 2;
								break;
							default:
								cnt = 1;
								break;
						}
						Marshal.ReleaseComObject(oUnits);
						// The Units mode always passes; only cnt carries the result.
						return true;
					default:
						return false;
				}
            }
            catch (System.Exception e1)
            {
                return false;
            }
        }
        /// <summary>
        /// An Index above the document count closes nothing. The close uses the application's
        /// current alert setting, and exceptions reach the caller after the flag is cleared.
        /// </summary>
        public override void DocumentClose(int Index, bool bSaveChanges)
        {
            try
            {
                Utils.Sleep(400);
                object oDocument = null;
                if (Index <= oUnicad.CADAppDocumentsCount)
                    oDocument = oUnicad.GetDocumentCOMObjectByIndex(Index);
                if (oDocument != null)
                {
                    bool oldDisplayAlertValue = oUnicad.CADAppDisplayAlerts;
                    bIgnoreAfterClose = true;
                    oUnicad.CloseTopLevelDocument(oDocument, oldDisplayAlertValue, bSaveChanges);
                    // A longer pause than ActDocClose uses, followed by the wait on "edge", comes
                    // before locOnAfterDocumentClose runs.
                    Utils.Sleep(2200);
					Utils.MagicWaitFor("edge", 1);
                    bIgnoreAfterClose = false;
                    locOnAfterDocumentClose();
                }
            }
            finally
            {
                bIgnoreAfterClose = false;
            }
        }
        /// <summary>
        /// Finds the document by full name; if no open document matches, nothing is closed. This
        /// overload does not call locOnAfterDocumentClose.
        /// </summary>
        public override void DocumentClose(string sFileName, bool bSaveChanges)
        {
            try
            {
                Utils.Sleep(400);
                object oDocument = oUnicad.GetDocumentCOMObjectByFullName(sFileName);
                if (oDocument != null)
                {
                    bool oldDisplayAlertValue = oUnicad.CADAppDisplayAlerts;
                    bIgnoreAfterClose = true;
                    oUnicad.CloseTopLevelDocument(oDocument, oldDisplayAlertValue, bSaveChanges);
                    Utils.Sleep(2200);
					Utils.MagicWaitFor("edge", 1);
				}
            }
            finally
            {
                bIgnoreAfterClose = false;
            }
        }
        /// <summary>
        /// For a part document, returns the member count on the first line. Each member then adds a
        /// block: an empty line, name, status, document name and variable count, followed by one
        /// "DisplayName=value" line per variable. Other documents or any failure give "".
        /// </summary>
        public override string DocFamilyInfo(string sFileName)
        {
            try
            {
                object oDocument = oUnicad.GetDocumentCOMObjectByFullName(sFileName);
                if (oDocument is PartDocument)
                {
                    StringBuilder strOut = new StringBuilder();
                    strOut.Append(((PartDocument)oDocument).FamilyMembers.Count.ToString() + "\n");
                    for (int i = 1; i <= ((PartDocument)oDocument).FamilyMembers.Count; i++)
                    {
                        FamilyMember FM = null;
                        FM = ((PartDocument)oDocument).FamilyMembers.Item(i);
                        // Each member is applied before its values are read, so the variables
                        // listed are those in effect for that member.
                        FM.Apply();
                        strOut.Append(String.Format("\n{0}\n{1}\n{2}\n{3}\n", FM.Name, FM.Status, FM.DocumentName, FM.VariableCount));
                        for (int n = 1; n <= FM.VariableCount; n++)
                            strOut.Append(String.Format("{0}={1}\n", ((dynamic)FM.get_Variable(n)).DisplayName, FM.get_Value(n)));
                    }
                    return strOut.ToString();
                }
                else
                    return "";
            }
            catch (System.Exception e1)
            {
                return "";
            }
        }
        public override void ObjectActivate()
        {
            oUnicad.CADAppActivate();
            oUnicad.CADAppVisible = true;
        }
        public override void DocumentActivate(int Index)
        {
            oUnicad.TopLevelDocWindowActivate(oUnicad.GetDocumentCOMObjectByIndex(Index));
        }
        public override void DocumentActivate(string sFileName)
        {
            oUnicad.TopLevelDocWindowActivate(oUnicad.GetDocumentCOMObjectByFullName(sFileName));
        }
        /// <summary>
        /// Parses sValue with the active document's units of measure for the unit type picked by
        /// CUnitEnum. Both a parse failure and having no active document return 0.
        /// </summary>
        public override double ActDocConvertToSI(ConversionUnits eUnit, string sValue)
        {
            if (oUnicad.ActiveDocument != null)
            {
                UnitsOfMeasure oUM = ((SolidEdgeDocument)oUnicad.ActiveDocument).UnitsOfMeasure;
                try
                {
                    return Convert.ToDouble(oUM.ParseUnit(CUnitEnum(eUnit), sValue));
                }
                catch (System.Exception e1)
                {
                }
            }
            return 0;
        }
        /// <summary>
        /// The reverse of ActDocConvertToSI: formats an SI value in the document's units, and any
        /// failure gives "".
        /// </summary>
        public override string ActDocConvertFromSI(ConversionUnits eUnit, double Value)
        {
            if (oUnicad.ActiveDocument != null)
            {
                UnitsOfMeasure oUM = ((SolidEdgeDocument)oUnicad.ActiveDocument).UnitsOfMeasure;
                try
                {
                    return Convert.ToString(oUM.FormatUnit(CUnitEnum(eUnit), Value));
                }
                catch (System.Exception e1)
                {
                }
            }
            return "";
        }
        /// <summary>
        /// Index is checked only against the upper bound. The returned name has its family part
        /// removed.
        /// </summary>
        public override string DocumentFullName(int Index)
        {
            if (oUnicad.CADAppCOMObject != null
                && Index <= ((Application)oUnicad.CADAppCOMObject).Documents.Count)
            {
                return oUnicad.GetFileNameWithoutFamily(
                    oUnicad.GetDocumentFullName(
                        ((Application)oUnicad.CADAppCOMObject).Documents.Item(Index)
                    )
                );
            }
            return "";
        }
        /// <summary>
        /// Files whose extension is unsupported are handed to the base implementation, with
        /// extension checking skipped there. AssociatedAppIndex 0 opens the file in Solid Edge, 1
        /// uses the view-and-markup verb or Design Manager, 2 uses the viewer, and any other value
        /// does nothing.
        /// </summary>
        public override void DocumentOpen(string sFileName, bool bSkipExtChecking, int AssociatedAppIndex)
        {
            string sPath = null;
            if (bSkipExtChecking || IsExtensionSupported(FileServer.GetExtensionName(sFileName)))
            {
                switch (AssociatedAppIndex)
                {
                    default:
                        break;
                    case 0:
                        try
                        {
                            // A minimized application window is restored before opening. Open
                            // failures are only written to the debug output.
                            if (oUnicad.CADAppWindowState == (short)WinState.MINIMIZED) { oUnicad.CADAppWindowState = (short)WinState.restored; }
                            ((Application)oUnicad.CADAppCOMObject).Documents.Open(sFileName);
                        }
                        catch (Exception e1)
                        {
							Debug.WriteLine("Se Open: " + e1.Message);
						}
                        // Managed file system paths get an extra pause and wait after the open.
                        if (FileServer.GetFileSystem(sFileName) == FILE_SYSTEM.MANAGED)
                        {
                            Utils.Sleep(1500);
                            Utils.MagicWaitFor("edge", 1);
                        }
						break;
                    case 1:
                        sPath = Convert.ToString(oUnicad.CADAppInstallPath());
                        try
                        {
                            System.Diagnostics.ProcessStartInfo psi = new System.Diagnostics.ProcessStartInfo(sFileName);
                            // BinarySearch needs a sorted array, so a copy of the verbs is sorted.
                            // A missing verb throws on purpose, to reach the DesMgr.exe fallback
                            // below.
                            string[] verbs = (string[])psi.Verbs.Clone();
                            Array.Sort(verbs);
                            if (Array.BinarySearch(verbs, VERB_VIEW_AND_MARKUP) < 0)
                                throw new Exception();
                            psi.Verb = VERB_VIEW_AND_MARKUP;
                            KillIcnt();
                            FileUtils.StartProcess(psi);
                        }
                        catch (Exception e1)
                        {
                            // The fallback runs only if the install directory exists. The file
                            // name is quoted so paths with spaces stay one argument.
                            if (FileServer.DirectoryExists(sPath))
                                FileUtils.StartProcess(FileServer.BuildPath(sPath, "DesMgr.exe"), "\"" + sFileName + "\"");
                        }
                        break;
                    case 2:
                        sPath = Convert.ToString(oUnicad.CADAppInstallPath());
                        // If the install directory is missing, nothing is started.
                        if (FileServer.DirectoryExists(sPath))
                            FileUtils.StartProcess(FileServer.BuildPath(sPath, "seviewer.exe"), "\"" + sFileName + "\"");
                        break;
                }
            }
            else
                base.DocumentOpen(sFileName, true, AssociatedAppIndex);
        }
		#region Open document settings

		/// <summary>
		/// Each key parameter maps to a second parameter that can switch it off;
		/// SetDocumentOpenParams uses this table. It is built once, when the type is initialized.
		/// </summary>
		private static readonly Dictionary<UNICAD_OPEN_DOCUMENT_PARAMS, UNICAD_OPEN_DOCUMENT_PARAMS> paramApplicators = locGetParamApplicators();

		private static Dictionary<UNICAD_OPEN_DOCUMENT_PARAMS, UNICAD_OPEN_DOCUMENT_PARAMS> locGetParamApplicators()
		{
			return new Dictionary<UNICAD_OPEN_DOCUMENT_PARAMS, UNICAD_OPEN_DOCUMENT_PARAMS>()
			{
				{ UNICAD_OPEN_DOCUMENT_PARAMS.UNICAD_OP_PARAM_RAPID_HIDDEN_LINE_RENDERING, UNICAD_OPEN_DOCUMENT_PARAMS.UNICAD_OP_PARAM_EXCL_AUTOMATIC_OPENING }
				,{ UNICAD_OPEN_DOCUMENT_PARAMS.UNICAD_OP_PARAM_RECOMPUTE, UNICAD_OPEN_DOCUMENT_PARAMS.UNICAD_OP_PARAM_EXCL_SUBSTITUTE_COMPONENTS }
				,{ UNICAD_OPEN_DOCUMENT_PARAMS.UNICAD_OP_PARAM_LASER_LINKS, UNICAD_OPEN_DOCUMENT_PARAMS.UNICAD_OP_PARAM_EXCL_LIGHTWEIGHT }
			};
		}

		public override void SetDocumentOpenParams(IDictionary<UNICAD_OPEN_DOCUMENT_PARAMS, bool> @params, int appIdx)
		{
			List<UNICAD_OPEN_DOCUMENT_PARAMS> _params = new List<UNICAD_OPEN_DOCUMENT_PARAMS>();

			foreach (UNICAD_OPEN_DOCUMENT_PARAMS curParam in @params.Keys)
			{
				// A key parameter is dropped when its mapped parameter is present and false.
				// Example: RECOMPUTE requested with EXCL_SUBSTITUTE_COMPONENTS = false is not
				// applied, while RECOMPUTE with that entry absent or true is applied.
				if (paramApplicators.ContainsKey(curParam) && @params.ContainsKey(paramApplicators[curParam])
					&& @params[paramApplicators[curParam]] == false)
					continue;
				_params.Add(curParam);
			}

			/* "Избыточные" параметры конфликтуют с целевыми и должны быть переопределены до установки целевых
			 *  параметров. Но они также подлежат восстановлению после закрытия - поскольку они являются реальными
			 *  параметрами CAD-модулей.
			 *  Для корректного восстановления порядок действий тоже важен - поэтому сортируем.
			 *  Для corner-case вида "выставляем лазерные ссылки, но выключаем автооткрытие" автооткрытие включится, но
			 *  порядок не будет определён. Если это правило действительно вstречается - автор Арбитража хорошо
			 *  подумает прежде, чем задавать его.                                                                      */
			_params.Sort();
			// Each kept parameter is applied with its own value from @params, in the enum order
			// given by the sort.
			foreach (UNICAD_OPEN_DOCUMENT_PARAMS curParam in _params)
				SetDocumentOpenParam(curParam, appIdx, @params[curParam]);
        }
		#endregion
		#endregion
	}
}
