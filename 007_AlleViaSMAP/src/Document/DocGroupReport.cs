/*
 * Shows one row per document from a DocArray or Pager source. Each row has fixed id, visible and
 * old-link columns, document attribute columns chosen by DAfilter (prefixed "DOC_"), and property
 * columns chosen by Pfilter. Load builds the columns and fills the rows twice. The first pass
 * finds property columns that came out empty, and the second rebuilds the table without them,
 * always keeping the sort property's column. Rows are added ordered by PartName with runs of
 * digits zero-padded. The id column is the primary key, which lets the row and visibility helpers
 * find a document's row by its ID.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Linq;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using C1.Win.C1FlexGrid;
using AlleVia.Common;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;


namespace AlleVia.SMAP.Document
{
    /// <summary>
    /// Exception with a fixed message for a data source whose type cannot be attached.
    /// </summary>
    public class WrongDataSourceException : Exception
    {
        public WrongDataSourceException() : base("Zvoleny datasource nelze pripojit kvuli nekompatibilite typu")
        {
        }
    }

    /// <summary>
    /// Zobrazuje skupenske vlastnosti skupiny Docs
    /// </summary>
    /// <remarks></remarks>
    public class DocGroupReport : BasePropReport
    {

        #region Fields
        /// <summary>
        /// NONE keeps every column. SMAP_ONLY removes empty columns only for properties whose
        /// SmapType is below STANDARD. ALL removes any empty property column.
        /// </summary>
        protected ColumnGroupEnum mRemoveEmptyC = ColumnGroupEnum.SMAP_ONLY;

        /// <summary>
        /// When true, each UserDocument row gets the negation of AreAllLinksActual in the old-link
        /// column. Other documents always get false.
        /// </summary>
        protected bool mCheckOldLinks;
        /// <summary>
        /// When true, a view index column receives each row's 0-based position in the sorted order.
        /// </summary>
        protected bool mUseViewIndex;
        /// <summary>
        /// Created lazily by DAfilter, which hooks it to onRepFilterChanged.
        /// </summary>
        protected DocAttribList mDocAF;
        /// <summary>
        /// Working copy of DAfilter, rebuilt on each Load pass. It may also contain NAME added
        /// implicitly.
        /// </summary>
        protected DocAttribList innerDAfilter;
        /// <summary>
        /// Copy of Pfilter used by FillDocRowProps to decide which property values go into a row.
        /// </summary>
        protected IDSet innerPfilter;

        /// <summary>
        /// True when NAME was not requested in the filter and was added automatically.
        /// </summary>
        protected bool mHasDefaultPartName;

        public enum ColumnGroupEnum
        {
            NONE = 0,
            SMAP_ONLY = 1,
            ALL = 2
        }

        public const string COLUMN_ID_NAME = "id_doc";
        public const string COLUMN_VISIBLE_NAME = "visible";
        public const string COLUMN_OLD_LINK_NAME = "VIEW_IsOldLink";
        /// <summary>
        /// E.g. DOCATTRIB.NAME gives the column "DOC_NAME".
        /// </summary>
        public const string COLUMN_DA_PREF = "DOC_";
        #endregion

        #region Constructors

        public DocGroupReport(System.ComponentModel.IContainer Container) : this()
        {
            // Registers the report with the designer container passed in.
            Container.Add(this);
        }

        public DocGroupReport() : base()
        {
        }

        #endregion

        #region Properties

        [Category("SMAP")]
        [Description("Nezobrazovat prazdne sloupce.")]
        [DefaultValue(ColumnGroupEnum.SMAP_ONLY)]
        public ColumnGroupEnum RemoveEmptyCols
        {
            get { return mRemoveEmptyC; }
            set { mRemoveEmptyC = value; }
        }

        [DefaultValue(false)]
        public bool CheckOldLinks
        {
            get { return mCheckOldLinks; }
            set { mCheckOldLinks = value; }
        }

        [DefaultValue(false)]
        public bool UseViewIndex
        {
            get { return mUseViewIndex; }
            set { mUseViewIndex = value; }
        }

        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public DocAttribList DAfilter
        {
            get
            {
                // The list is created and subscribed once, so the getter never returns null.
                if (mDocAF == null)
                {
                    mDocAF = new DocAttribList();
                    mDocAF.ListChange += onRepFilterChanged;
                }

                return mDocAF;
            }
        }

        #endregion

        #region Tabulka

        protected override void InitTable()
        {
            mDT = new DataTable("DocGroupReport");
            DataColumn idCol = AddFixedCol(COLUMN_ID_NAME, typeof(int));
            idCol.Caption = "ID";
            AddFixedCol(COLUMN_VISIBLE_NAME, typeof(bool)).Caption = "is visible";
            AddFixedCol(COLUMN_OLD_LINK_NAME, typeof(bool));
            // The id primary key makes Rows.Find(ID) work. A second row with the same document ID
            // makes Rows.Add throw.
            mDT.PrimaryKey = new DataColumn[] { idCol };
        }

        protected override bool IsDataSourceTypeSupported(object Ds)
        {
            Type dsType = Ds.GetType();
            // Accepts DocArray or Pager, or any subclass of either. Ds must not be null.
            return dsType.IsSubclassOf(typeof(DocArray)) | dsType == typeof(DocArray) | (dsType.IsSubclassOf(typeof(Pager)) | dsType == typeof(Pager));
        }

        #endregion

        #region Metody pro nazvy sloupcu

        /// <summary>
        /// Vraci string nazvu sloupce ktery je zobrazovan
        /// </summary>
        /// <param name="DA"></param>
        /// <returns></returns>
        /// <remarks></remarks>
        public static string GetDADisplayColName(DOCATTRIB DA)
        {
            return DocGroupReport.COLUMN_DA_PREF + DA.ToString();
        }

        public static string GetDANum0ColName(DOCATTRIB DA)
        {
            // Used only for STATUS, where it holds the numeric status ID next to the display text.
            return DocGroupReport.COLUMN_NUM0_PREF + DA.ToString();
        }


        #endregion

        #region Nastaveni odpovidajicich datasourcu

        /// <summary>
        /// Nacte vsechna potrebna data.
        /// </summary>
        /// <remarks></remarks>
        protected override void Load()
        {
            // With no data source the table keeps its previous contents.
            if (DataSource is null)
                return;
            innerDAfilter = new DocAttribList();
            innerPfilter = new IDSet();
            // Nastavi tabulku
            mDT.BeginLoadData();
            mDT.Clear();
            ClearCols();
            // First pass: no property is ignored, so emptiness can be measured on every column.
            SetUpColumns(new List<int>());
            LoadCore();
            mDT.EndLoadData();

            // Cist jen udaje vcas.
            // 03/11/2006 EM potreba u ke smazani sloupcu ktere jsou primym SORT ... ignoruje pokud je vice hodnot..
            List<int> removedColumns = new List<int>();
            if (RemoveEmptyCols != ColumnGroupEnum.NONE)
            {
                // The loop runs from the last column backwards, and idx is checked against Count
                // before each access.
                for (int idx = mDT.Columns.Count - 1; idx >= 0; idx += -1)
                {
                    if (idx < mDT.Columns.Count)
                    {
                        DataColumn col = mDT.Columns[idx];
                        int propID = BasePropReport.GetPropID(col);
                        // Fixed, "DOC_" and other prefixed columns give -1 here and are never
                        // removed.
                        if (propID > 0)
                        {
                            if (DBCache.Properties.Contains(propID))
                            {
                                string cName = col.ColumnName;
                                I_Property p = DBCache.Properties[propID];
                                // With SMAP_ONLY, only properties whose SmapType is below STANDARD
                                // are candidates.
                                if (RemoveEmptyCols == ColumnGroupEnum.ALL || p.SmapType < PROP_CLASS.STANDARD)
                                {
                                    // The sort property's column stays even when empty.
                                    if (!(GetDisplayColName(SortPropID) == cName))
                                    {
                                        if (IsEmptyCol(col))
                                            removedColumns.Add(propID);
                                    }
                                }
                            }
                        }
                    }
                }
            }

            // Nastavi tabulku (podruhe)
            innerDAfilter = new DocAttribList();
            innerPfilter = new IDSet();
            mDT.BeginLoadData();
            mDT.Clear();
            ClearCols();
            SetUpColumns(removedColumns);
            LoadCore();
            mDT.EndLoadData();
            // AcceptChanges leaves all loaded rows Unchanged, so only later edits show as changes.
            mDT.AcceptChanges();
        }

        public static string PadNumbers(string input)
        {
            // Every digit run is left-padded with zeros to 10 characters, so plain text ordering
            // matches numeric order. E.g. "Part2" becomes "Part0000000002", which sorts before
            // "Part0000000010" from "Part10". Runs longer than 10 digits stay unchanged.
            return System.Text.RegularExpressions.Regex.Replace(input, "[0-9]+", match => match.Value.PadLeft(10, '0'));
        }
        /// <summary>
        /// All documents are collected first so they can be sorted by padded PartName. OrderBy
        /// keeps the source order for equal keys. A null PartName makes Regex.Replace throw.
        /// </summary>
        protected void LoadCore()
        {
            // Naplni tabulku
            var u = this.GetSourceEnumerator();
            u.Reset();
            List<DBDocument> dlist = new List<DBDocument>();
            while (u.MoveNext())
            {
                var D = (DBDocument)u.Current;
                dlist.Add(D);
            }
            var dsorted = dlist.OrderBy(x => PadNumbers(x.PartName));
            var enumDocs = dsorted.GetEnumerator();
            while (enumDocs.MoveNext())
                AddRow(enumDocs);
        }


        /// <summary>
        /// The enumerator's Current must already be the document. Cells are filled before the row
        /// is added, so the table only ever receives complete rows.
        /// </summary>
        protected System.Data.DataRow AddRow(IEnumerator enumDoc)
        {
            DataRow r = mDT.NewRow();
            BeforeNewRowAdded(r, enumDoc);
            mDT.Rows.Add(r);
            return r;
        }

        protected virtual void BeforeNewRowAdded(DataRow R, IEnumerator enumDoc)
        {
            DBDocument D = (DBDocument)enumDoc.Current;
            string displayColName = default;

            // enumDoc je jiz nastavena na spravny radek

            R[COLUMN_VISIBLE_NAME] = true;
            R[COLUMN_ID_NAME] = D.ID;
            // The row is not yet in the table, so the first row gets 0, the second 1, and so on.
            if (mUseViewIndex)
                R[COLUMN_VIEW_INDEX_NAME] = mDT.Rows.Count;

            if (mCheckOldLinks && typeof(UserDocument).IsInstanceOfType(D))
                R[COLUMN_OLD_LINK_NAME] = !((UserDocument)D).AreAllLinksActual(Convert.ToInt32(int.MaxValue), false);
            else
                R[COLUMN_OLD_LINK_NAME] = false;
            // Each requested attribute goes to its "DOC_" column. STATUS also fills the int column
            // created for it in SetDocCols.
            if (innerDAfilter.Count > 0)
            {
                int i;
                // Ulozi hodnoty atributu vybraneho dokumentu
                for (i = 0; i < innerDAfilter.Count; i++)
                {
                    DOCATTRIB DA = innerDAfilter[i];
                    displayColName = GetDADisplayColName(DA);
                    switch (DA)
                    {
                        case DOCATTRIB.PATH:
                            {
                                R[displayColName] = D.DisplayPath();
                                break;
                            }

                        case DOCATTRIB.NAME:
                            {
                                R[displayColName] = D.PartName;
                                break;
                            }

                        case DOCATTRIB.VERSION:
                            {
                                R[displayColName] = D.DisplayVersion();
                                break;
                            }

                        case DOCATTRIB.REVISION:
                            {
                                R[displayColName] = D.DisplayRevision();
                                break;
                            }

                        case DOCATTRIB.STATUS:
                            {
                                R[displayColName] = D.DisplayStatus();
                                R[GetDANum0ColName(DA)] = D.StatusID;
                                break;
                            }

                        case DOCATTRIB.PRIORITY:
                            {
                                R[displayColName] = D.DisplayPriority();
                                break;
                            }

                        case DOCATTRIB.EXTENSION:
                            {
                                // The extension is stored in upper case, so "pdf" shows as "PDF".
                                R[displayColName] = D.DisplayExtension().ToUpper();
                                break;
                            }

                        default:
                            {
                                // Attributes without a special case take their value from GetVal.
                                R[displayColName] = D.GetVal(DA);
                                break;
                            }
                    }
                }
            }

            // Property values are written last, using the ID set copied from Pfilter for this
            // pass.
            FillDocRowProps(R, D, this, innerPfilter); // ED 1.12.09 Vylepseni nacitani neignorovanch sloupcu
        }

        // ED 1.12.09 Vylepseni nacitani neignorovanch sloupcu
        protected internal static void FillDocRowProps(DataRow R, DBDocument D, BasePropReport bpr, IDSet Pfilter)
        {
            // ED 20.11.09 Nove to nacita properties, je tak rychlejsi
            foreach (PropValTwin PVT in D.Properties)
            {
                // ED 21.2.07 Nezobrazi invisible znaky " "
                if (!bpr.HideInvisibleChars || !D.IsInvisibleChar(PVT.Id_prop))
                {
                    if (Pfilter.Contains(PVT.Id_prop))
                    {
                        // ED 22.2.07 Je zde i Enum 
                        if (bpr.ContainsColName(DocGroupReport.GetNum0ColName(PVT.Id_prop)))
                            R[bpr.DataNum0Column(PVT.Id_prop)] = PVT.numVal[0];
                        if (bpr.ContainsColName(DocGroupReport.GetNum1ColName(PVT.Id_prop)))
                            R[bpr.DataNum1Column(PVT.Id_prop)] = PVT.numVal[1];
                        if (bpr.ContainsColName(DocGroupReport.GetIsNumColName(PVT.Id_prop)))
                            R[bpr.DataIsNumColumn(PVT.Id_prop)] = false; // e postup u classic se lisi False -> True

                        // && binds tighter than ||, so the uccNone test applies only to AUTOINT.
                        // HEX, DOUBLE and INTEGER qualify regardless of unit class.
                        if (bpr.DisplayUnits)
                        {
                            // ED 22.2.07 urceni zda je prop display s jednotkama ci ne
                            if (PVT.SmapTyp == PROP_CLASS.PROP_CLASS_HEX || PVT.SmapTyp == PROP_CLASS.PC_DOUBLE || PVT.SmapTyp == PROP_CLASS.PC_INTEGER || PVT.SmapTyp == PROP_CLASS.PROP_CLASS_AUTOINT && PVT.unitclass == UNIT_CLASS.uccNone)
                            {
                                R[bpr.DataNoUnitColumn(PVT.Id_prop)] = PVT.strValForm;
                                if (bpr.ContainsColName(GetNoUnitColName(PVT.Id_prop)))
                                {
                                    // unitStr stays empty when IsNumStr accepts the formatted
                                    // value. Otherwise it comes from CustomUnit for USER_UNIT, or
                                    // from UnitToString in Czech. An exception leaves it as
                                    // computed so far.
                                    string unitStr = "";
                                    try
                                    {
                                        I_SMAPProperty P = DBCache.CatProp[D.ID_Cat, PVT.Id_prop];

                                        if (!UnitMan.IsNumStr(PVT.strValForm))
                                        {
                                            if (P.Unit == UNIT.USER_UNIT)
                                                unitStr = P.CustomUnit;
                                            else
                                                unitStr = UnitMan.UnitToString(((I_Property)P).UnitClass, P.Unit, Language.Czech);
                                        }

                                        R[bpr.DataIsNumColumn(PVT.Id_prop)] = !string.IsNullOrEmpty(unitStr); // Pokud je unit = "", tak IS_NUM = False. Bude se to pouzivat na formatovani v GUI kde bude Falese oznacneno cervene
                                    }
                                    catch (Exception ex)
                                    {
                                    }

                                    // When the value ends with ")", the unit goes inside the
                                    // bracket. E.g. "12 (3)" with unit "mm" becomes "12 (3 mm)".
                                    // Otherwise the unit is appended after a space.
                                    if (Strings.Len(unitStr) > 0)
                                    {
                                        if (PVT.strValForm.EndsWith(")"))
                                            R[bpr.DataDisplayColumn(PVT.Id_prop)] = PVT.strValForm.Substring(0, PVT.strValForm.Length - 1).TrimEnd() + " " + unitStr + ")";
                                        else
                                            R[bpr.DataDisplayColumn(PVT.Id_prop)] = PVT.strValForm + " " + unitStr;
                                    }
                                    else
                                    {
                                        R[bpr.DataDisplayColumn(PVT.Id_prop)] = PVT.strValForm;
                                    }
                                }
                            }
                            else
                            {
                                R[bpr.DataDisplayColumn(PVT.Id_prop)] = PVT.strValForm;
                            }
                        }
                        else
                        {
                            R[bpr.DataDisplayColumn(PVT.Id_prop)] = PVT.strValForm;
                        }
                    }
                }
            }
        }

        // ED 1.12.09 Pridan parametr sp co je seznam ignorovanych sloupcu. Nejsou nove zarazovany.


        protected virtual void SetUpColumns(List<int> ignoredColumnIDs)
        {
            innerDAfilter.AddFrom(DAfilter);
            SetDocCols(innerDAfilter);
            if (mUseViewIndex)
                AddCol(COLUMN_VIEW_INDEX_NAME, typeof(int));
            innerPfilter.AddFrom(Pfilter);
            SetPropCols(Pfilter, DisplayUnits, ignoredColumnIDs);
        }

        protected virtual void SetDocCols(DocAttribList DAfilter)
        {
            // NAME is added before the loop below. When called from SetUpColumns, the parameter is
            // the same list as innerDAfilter, and adding during the loop would break the
            // enumeration.
            mHasDefaultPartName = !innerDAfilter.Contains(DOCATTRIB.NAME);
            if (mHasDefaultPartName)
                innerDAfilter.Add(DOCATTRIB.NAME);
            string cName = null;

            foreach (DOCATTRIB DA in DAfilter)
            {
                int att = (int)DA;
                cName = DocGroupReport.GetDADisplayColName((DOCATTRIB)att);
                var c = default(DataColumn);
                // An existing column is reused and only its caption is refreshed.
                if (htColsByName.Contains(cName))
                {
                    c = (DataColumn)htColsByName[cName];
                }
                else
                {
                    c = AddCol(cName, typeof(string));
                }
                c.Caption = GetDAColCaption((DOCATTRIB)att);

                if (att == (int)DOCATTRIB.STATUS)
                    AddCol(GetDANum0ColName((DOCATTRIB)att), typeof(int));
            }
        }

        protected internal static string GetDAColCaption(DOCATTRIB DA)
        {
            // The caption is a localized string whose key is "da" plus the attribute name, e.g.
            // "daNAME".
            return LocalLRS.GetStr("da" + DA.ToString());
        }

        /// <summary>
        /// Vrací enumerator aktuálního zdroje
        /// </summary>
        /// <returns>Protože by bylo špatné kopírovat všechny zdroje, pouzejeme enumerator</returns>
        /// <remarks></remarks>
        protected virtual IEnumerator GetSourceEnumerator()
        {
            // DataSource.Data is cast to ICollection. Derived reports can override this to
            // enumerate something else.
            return ((ICollection)(object)DataSource.Data).GetEnumerator();
        }

        public bool HasDefaultPartName
        {
            get
            {
                return mHasDefaultPartName;
            }
        }

        public DataRow GetRow(int ID)
        {
            // Uses the id primary key and returns null when no row has that ID.
            return Table.Rows.Find(ID);
        }

        /// <summary>
        /// Pokud je rezim kde je pouze jeden visible nebo neni post tak vraci radek s tims visibile, pokud je jich vice nebo neni vraci Null
        /// </summary>
        /// <returns>potencialni row formu System.Data.DataRow, pokud je v rezimu kdy neni povolen post tak vraci prvni visible, pokud je jiny pocet visible vraci Null</returns>
        /// <remarks></remarks>
        public DataRow GetSingleVisibleRow()
        {
            DataRow dr = null;

            // Neni to rychle. Da se to udelat nejepsi s pomoci vnitrnich metodu?
            foreach (DataRow d in Table.Rows)
            {
                if (Conversions.ToBoolean(d[COLUMN_VISIBLE_NAME]))
                {
                    if (dr is null)
                    {
                        dr = d;
                    }
                    else
                    {
                        return null;
                    }
                }
            }

            return dr;
        }

        /// <summary>
        /// Returns 0 when there is not exactly one visible row.
        /// </summary>
        public int GetSingleVisibleID()
        {
            var row = GetSingleVisibleRow();
            if (row is null)
                return default;
            else
                return Conversions.ToInteger(row[COLUMN_ID_NAME]);
        }

        /// <summary>
        /// An unknown document ID gives false, and SetDocVisible ignores it.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public bool GetDocVisible(int docID)
        {
            return GetDocVisible(GetRow(docID));
        }
        public void SetDocVisible(int docID, bool value)
        {
            SetDocVisible(GetRow(docID), value);
        }
        public static bool GetDocVisible(DataRow docRow)
        {
            if (docRow is null)
                return false;
            return Conversions.ToBoolean(docRow[COLUMN_VISIBLE_NAME]);
        }
        public static void SetDocVisible(DataRow docRow, bool value)
        {
            if (docRow is null)
                return;
            docRow[COLUMN_VISIBLE_NAME] = value;
        }

        #endregion
    }
}
