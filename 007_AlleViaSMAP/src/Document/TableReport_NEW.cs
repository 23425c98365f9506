using System;
using System.Collections;
using System.Windows.Forms;
using System.ComponentModel;
using System.Data;

namespace AlleVia.SMAP.Document
{
	// table, tj seznam položek které mají jednotný strukuturu

	public abstract class TableReport_NEW : BaseReport
	{

		#region CONSTNTS

		/// <summary>
		/// Each property can have a display column, a numeric sort column "SORT"+name, and an
		/// upper-bound column "SORT@"+name for intervals.
		/// </summary>
		public const string COLUMN_VIEW_PREF = "VIEW_";
		public const string COLUMN_NUM0_PREF = "SORT";
		public const string COLUMN_NUM1_PREF = "SORT@";
		public const string COLUMN_VIEW_INDEX_NAME = "VIEW_index";

		#endregion

		protected DataTable mDT;
		protected Hashtable htColsByName = new Hashtable();
		protected Hashtable htFixedColsByName = new Hashtable();

		public TableReport_NEW()
		{
			// Runs from the base constructor before a subclass constructor could create mDT. If
			// mDT is still null, iterating its columns throws.
			InitTable();
		}

		protected virtual void InitTable()
		{
			htColsByName.Clear();
			foreach (DataColumn col in mDT.Columns)
			{
				// Lookups use the upper-cased name, so column names that differ only in case
				// clash.
				htColsByName.Add(col.ColumnName.ToUpper(), col);
			}
		}

		[Browsable(false)]
		public DataTable Table
		{
			get
			{
				return mDT;
			}
		}

		// =========== COLUMN MANIPULATION ===============
		// metody na tvorbu a mazani sloupcu v table

		protected DataColumn AddCol(string name, Type type)
		{
			DataColumn col = mDT.Columns.Add(name, type);
			// The table is updated before the index. A name that is already indexed throws only
			// after the column is already in the table.
			htColsByName.Add(name.ToUpper(), col);
			return col;
		}

		protected void RemoveCol(DataColumn col)
		{
			htColsByName.Remove(col.ColumnName.ToUpper());
			mDT.Columns.Remove(col);
		}

		protected void RemoveCol(string name)
		{
			// Throws on an unknown name, because the lookup returns null.
			RemoveCol((DataColumn)htColsByName[name.ToUpper()]);
		}

		// ======== FIXED COLUMNS - slopce, ktery muzou existovat vzadycky nezavisle na datech, napr. jmena sloupcu, id, citelny popisek atd.

		protected DataColumn AddFixedCol(string name, Type type)
		{
			DataColumn col = AddCol(name, type);
			htFixedColsByName.Add(name.ToUpper(), col);
			return col;
		}

		protected bool IsFixedCol(DataColumn col)
		{
			return htFixedColsByName.Contains(col.ColumnName.ToUpper());
		}

		// uvolni sloupce tabulky, fixed nemaze
		protected void ClearCols()
		{
			// The keys are copied first because RemoveCol changes the hashtable while it is being
			// enumerated.
			ArrayList alColsName = new ArrayList(htColsByName.Keys);
			foreach (string colName in alColsName)
			{
				if (!htFixedColsByName.Contains(colName))
				{
					RemoveCol(colName);
				}
			}
		}

		protected virtual bool IsEmptyCol(DataColumn col)
		{
			foreach (DataRow row in mDT.Rows)
			{
				// Null and DBNull both give an empty string here, so they count as empty. A table
				// with no rows counts every column as empty.
				if (System.Convert.ToString(row[col]) != string.Empty)
				{
					return false;
				}
			}
			return true;
		}

		// ======== SEMANTIC - pojmenovani pripon sloupcu, ktere v sobe nesou tridenou informaci--
		public static string GetDisplayColName(string colName)
		{
			return (colName);
		}

		public static string GetNum0ColName(string colName)
		{
			return (COLUMN_NUM0_PREF + colName);
		}

		public static string GetNum1ColName(string colName)
		{
			return (COLUMN_NUM1_PREF + colName);
		}

		public DataColumn DataDisplayColumn(string colName)
		{
			return (DataColumn)htColsByName[GetDisplayColName(colName).ToUpper()];
		}

		public DataColumn DataNum0Column(string colName)
		{
			return (DataColumn)htColsByName[GetNum0ColName(colName).ToUpper()];
		}

		public DataColumn DataNum1Column(string colName)
		{
			return (DataColumn)htColsByName[GetNum1ColName(colName).ToUpper()];
		}

		// control essential columns exist
		protected internal bool ContainsColName(string colName)
		{
			return htColsByName.Contains(colName.ToUpper());
		}


		// test jestli je v tabulce tato property
		public bool ContainsCol(string colName)
		{
			return ContainsColName(GetDisplayColName(colName));
		}

		// test jestli je double value
		public bool IsSortDouble(string colName)
		{
			return (ContainsColName(GetNum0ColName(colName)));
		}

		// test jestli je interval
		public bool IsSortInterval(string colName)
		{
			return (ContainsColName(GetNum1ColName(colName)));
		}

        /// <summary>
        /// Removes the display, sort and interval columns for one property. Each is removed only if
        /// it exists.
        /// </summary>
        protected virtual void RemoveSpecCols(string colName)
        {
            // odtranit sloupce v pripade, ze property jiz neni v puvodni strukture
            if (ContainsCol(colName))
            {
                RemoveCol(colName);
            }
            // odtranit sloupce v pripade, ze property jiz nema v puvodni strukture sort double nebo interval
            if (IsSortDouble(colName))
            {
                RemoveCol(GetNum0ColName(colName));
            }
            if (IsSortInterval(colName))
            {
                RemoveCol(GetNum1ColName(colName));
            }
        }
	}
}
