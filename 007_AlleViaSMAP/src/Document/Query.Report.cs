/*
 * Four report components each fill a typed data table from a different kind of source: the
 * property values of one Document, a PropsDict of property definitions, a CatDict of categories,
 * or a PropertyStorage. Each overrides the same three hooks of its base report. InitTable creates
 * mDT and sets column captions, IsDataSourceTypeSupported accepts a source kind, and Load clears
 * and rebuilds the rows. The filters that decide which rows are added are Pfilter, the type filter
 * and the hidden-property switch.
 */
using System;
using System.ComponentModel;
using AlleVia.Common;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.DB;
using static AlleVia.SMAP.Base.Settings;
using System.Collections.Specialized;
using Microsoft.VisualBasic;
using AlleVia.Common.Streams;

namespace AlleVia.SMAP.Document
{
	public class DocValsReport : BasePropReport
	{
		public DocValsReport() : base() {}
		public DocValsReport(System.ComponentModel.IContainer Container) : this() { Container.Add(this); }

		protected override void InitTable()
		{
			// mDT is assigned before base.InitTable runs, so the base call works on this typed
			// table.
			this.mDT = new repTable.PropValDataTable();

			repTable.PropValDataTable propValTable = (repTable.PropValDataTable)this.mDT;

			propValTable.id_propColumn.Caption = "ID";
			propValTable.NameColumn.Caption = LocalLRS.GetStr("strName", null);
			propValTable.StrValColumn.Caption = LocalLRS.GetStr("strValue", null);
			propValTable.Smap_typeColumn.Caption = LocalLRS.GetStr("strPropType", null);
			propValTable.LabelColumn.Caption = LocalLRS.GetStr("strDxfLabel", null);

			base.InitTable();
		}

		protected override bool IsDataSourceTypeSupported(object Ds)
		{
			// IsSubclassOf is false for the type itself, so the equality test is what lets a plain
			// Document through.
			return Ds.GetType().IsSubclassOf(typeof(Document)) | (Ds.GetType() == typeof(Document));
		}

		protected override void Load()
		{
			if (this.DataSource == null)
				return;
            repTable.PropValDataTable propTable = (repTable.PropValDataTable)this.mDT;
            QSearchProp qsprop;
            int id_cat;
            repTable.PropValRow row;

			I_SMAPProperty pd;
			string sUnit;

			// Clearing first keeps repeated loads from piling up rows.
			propTable.Clear();
			foreach (PropValTwin prop in ((Document)this.DataSource).Properties)
			{
				if (mHideInvisibleChars && ((Document)this.DataSource).IsInvisibleChar(prop.Id_prop))
					continue;

				// An empty Pfilter passes every property. Rows.Contains looks up the primary key,
				// so id_prop must be that key; if a property id occurs twice, only the first one
				// is kept. Names rejected by Document.IsReportableProp are dropped.
				if ((this.Pfilter.Count == 0 || this.Pfilter.Contains(prop.Id_prop)) && (!propTable.Rows.Contains(prop.Id_prop)) && (Document.IsReportableProp(prop.Name)))
				{
					row = propTable.NewPropValRow();
					row.id_prop = prop.Id_prop;
					// A null alias lookup means the property has no quick-search alias, so its own
					// name is shown.
					qsprop = QuickSearchInfo.Aliases[prop.GUIDprop];
					if (qsprop == null)
						row.Name = prop.Name;
					else
						row.Name = qsprop.AliasName;
					row.Smap_type = (short)prop.SmapTyp;
					row.StrVal = prop.strValForm;

                    // Only large text, memo and single-line memo properties get a label and a
                    // unit; every other type keeps just its formatted value.
                    if (prop.SmapTyp == PROP_CLASS.PROP_LARGE_TEXT ||
                        prop.SmapTyp == PROP_CLASS.PROP_MEMO ||
                        prop.SmapTyp == PROP_CLASS.PROP_MEMO_SINGLE_LINE)
                    {
                        id_cat = ((Document)this.DataSource).ID_Cat;
						// Contains is checked first, so the indexer is only used for a
						// category/property pair that exists.
						if (DBCache.CatProp.Contains(id_cat, prop.Id_prop))
						{
							pd = DBCache.CatProp[id_cat, prop.Id_prop];
							if (!General.IsDBEmpty(pd.Label))
								row.Label = pd.Label;

							if (this.DisplayUnits)
							{
								sUnit = "";
								// Boolean values never get a unit. UC_USER shows the free-text
								// CustomUnit, and any other class is formatted by UnitMan. For
								// example, a value "12" with the unit "mm" becomes "12 mm".
								if (prop.ValFormat != VAL_FORMAT.VAL_FORMAT_BOOL)
									if (pd.UnitClass == UNIT_CLASS.UC_USER)
										sUnit = pd.CustomUnit;
									else
										sUnit = UnitMan.UnitToString(pd.UnitClass, pd.Unit);
								if (!String.IsNullOrEmpty(sUnit))
									row.StrVal += " " + sUnit;
							}
						}
					}
					propTable.AddPropValRow(row);
				}
			}

			// AcceptChanges leaves the new rows unchanged. The view then sorts by type first and
			// by name within each type.
			propTable.AcceptChanges();
			propTable.DefaultView.Sort = "smap_type,name";
		}

		public repTable.PropValDataTable PropValDataTable
		{
			get
			{
				return (repTable.PropValDataTable)this.mDT;
			}
		}
	}


	public class PropDictReport : BasePropReport
	{
		public PropDictReport() : base() { }
		public PropDictReport(System.ComponentModel.IContainer Container) : this() { Container.Add(this); }

		#region Type filter
		/// <summary>
		/// mPropClassArray keeps the array exactly as it was set. mPropClassHT is the lookup set
		/// built from it that Load tests against.
		/// </summary>
		protected AlleVia.Common.Streams.PROP_CLASS[] mPropClassArray = new AlleVia.Common.Streams.PROP_CLASS[] { };
		protected System.Collections.Specialized.HybridDictionary mPropClassHT = new System.Collections.Specialized.HybridDictionary();
		[Browsable(true)]
		[Description("Jake smap_typy se maji nahrat do reportu. Pokud je prazdny, pak vsechny")]
		[Category("SMAP")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public AlleVia.Common.Streams.PROP_CLASS[] Prop_Types
		{
			get
			{
				return this.mPropClassArray;
			}
			set
			{
				// A null value is ignored, so the previous filter stays in place.
				if (value == null)
					return;
				this.mPropClassArray = value;
				this.mPropClassHT.Clear();
				foreach (AlleVia.Common.Streams.PROP_CLASS prop_type in value)
				{
					// PROP_NONE entries are skipped, so an array that holds only PROP_NONE leaves
					// the set empty, and an empty set means no type filter at all.
					if (prop_type == AlleVia.Common.Streams.PROP_CLASS.PROP_NONE && (short)prop_type == 0)
						continue;
					// Each type is both key and value, so duplicates in the array collapse into
					// one entry.
					this.mPropClassHT[prop_type] = prop_type;
				}
			}
		}
		#endregion

		protected override void InitTable()
		{
			this.mDT = new repTable.PropDataTable();
			base.InitTable();
		}

		protected override bool IsDataSourceTypeSupported(object Ds)
		{
			return Ds.GetType().IsSubclassOf(typeof(PropsDict)) | (Ds.GetType() == typeof(PropsDict));
		}

		protected override void Load()
		{
			if (this.DataSource == null)
				return;
            repTable.PropDataTable propTable;
            repTable.PropRow pr;
			
			propTable = (repTable.PropDataTable)this.mDT;
			bool noFilter = this.mPropClassHT.Count == 0;

			propTable.Clear();
			foreach (PropDef prop in (System.Collections.IEnumerable)this.DataSource.Data)
			{
				// A property needs to pass both the type filter and Pfilter, and an empty filter
				// lets everything through.
				if ((noFilter || this.mPropClassHT.Contains(prop.SmapType)) &&
					(this.Pfilter.Count == 0 || this.Pfilter.Contains(prop.ID)))
				{
					pr = propTable.NewPropRow();
					pr.ID_GUID = prop.GUIDProp;
					if (this.DisplayAlias)
						pr.Name = prop.AliasName;
					else
						pr.Name = prop.Name;
					pr.Smap_type = (short)prop.SmapType;
					pr.Selected = false;
					propTable.AddPropRow(pr);
				}
			}

			propTable.AcceptChanges();
			propTable.DefaultView.Sort = "Smap_type, Name";
		}
	}

	public class CatDictReport : TableReport_NEW
	{
		public CatDictReport() : base() { }
		public CatDictReport(System.ComponentModel.IContainer Container) : this() { Container.Add(this); }

		public repTable.CatDataTable CatTable
		{
			get
			{
				return (repTable.CatDataTable)this.mDT;
			}
		}

		/// <summary>
		/// _CD keeps the source typed as CatDict so Load can read LoadDocCounts. The setter casts
		/// before it calls the base, so a source of any other type throws here.
		/// </summary>
		CatDict _CD;
		public override I_Reportable_NEW DataSource
		{
			get
			{
				return base.DataSource;
			}
			set
			{
				this._CD = (CatDict)value;
				base.DataSource = value;
			}
		}

		protected override void InitTable()
		{
			this.mDT = new repTable.CatDataTable();

			repTable.CatDataTable catTable = (repTable.CatDataTable)this.mDT;

			catTable.id_catColumn.Caption = "ID";
			catTable.BranchColumn.Caption = LocalLRS.GetStr("strCategory", null);
			catTable.SpecColumn.Caption = LocalLRS.GetStr("strSpecification", null);
			catTable.aGUIDColumn.Caption = "GUID";
			catTable.normColumn.Caption = LocalLRS.GetStr("strNorm", null);
			catTable.catalogColumn.Caption = LocalLRS.GetStr("strCatalog", null);
			catTable.LastCatColumn.Caption = LocalLRS.GetStr("strCategory", null);
			catTable.VersionColumn.Caption = LocalLRS.GetStr("strVersion", null);
			
			base.InitTable();
		}

		protected override bool IsDataSourceTypeSupported(object Ds)
		{
			return Ds.GetType().IsSubclassOf(typeof(CatDict)) | (Ds.GetType() == typeof(CatDict));
		}

		protected override void Load()
		{
			if (this.DataSource == null)
				return;
			
			repTable.CatDataTable catTable = null;
			repTable.CatRow catRow = null;
			CatDict cd = (CatDict)this.DataSource;
			catTable = (repTable.CatDataTable)this.mDT;

			catTable.Clear();
			foreach (Category cat in (System.Collections.IEnumerable)this.DataSource.Data)
			{
				catRow = catTable.NewCatRow();
			    catRow.id_cat = cat.ID;
				catRow.Branch = cat.Branch;
				catRow.Spec = cat.Specification;
				catRow.aGUID = cat.GUIDVer.GUID;
				catRow.norm = cat.Norma;
				catRow.catalog = cat.Catalog;
				// SortVersion holds the version as an integer for numeric ordering, and Version
				// holds the same version as text for display.
				catRow.SortVersion = cat.GUIDVer.Version.ToInteger();
				catRow.LastCat = General.GetLastCat(cat.Branch);
				catRow.Version = cat.GUIDVer.Version.ToString();
				// Document counts are read from the database only when LoadDocCounts is set. A
				// negative count is clamped to 0, and without the flag every count is 0.
				if (this._CD.LoadDocCounts)
				{
					catRow.DocCount = DBCat.GetDocCountByIDCat(cat.ID);
					if (catRow.DocCount < 0)
						catRow.DocCount = 0;
				}
				else
					catRow.DocCount = 0;
                catTable.AddCatRow(catRow);
			}

			// Categories are sorted by branch, and within a branch the highest version comes
			// first.
			catTable.DefaultView.Sort = "branch ASC,sortversion DESC";
		}

	}

	public class PropertyStorageReport : BasePropReport
	{
		public PropertyStorageReport() : base() { }
		public PropertyStorageReport(System.ComponentModel.IContainer Container) : this() { Container.Add(this); }

		protected override void InitTable()
		{
			// This empty table exists only until Load replaces it.
			mDT = new PropertyStorageSet.PropDataTable();
			base.InitTable();
		}

		protected override bool IsDataSourceTypeSupported(object Ds)
		{
			return Ds is PropertyStorage;
		}

		protected override void Load()
		{
			// mDT is pointed at the storage's own Prop table, so no rows are copied and the report
			// shows that table directly.
			mDT = ((PropertyStorage)mDS).Prop;
		}
	}
}
