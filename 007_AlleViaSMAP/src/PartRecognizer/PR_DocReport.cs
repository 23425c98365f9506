using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using Microsoft.VisualBasic;

using AlleVia.SMAP.Base;
using AlleVia.SMAP.Document;

namespace AlleVia.SMAP.PartRecognizer
{
	/// <summary>
	/// Extends the group report with a ratio column, as text and as a number, for PR_ResultArray
	/// sources.
	/// </summary>
	public class PR_DocReport:DocGroupReport
	{
		public PR_DocReport(IContainer Container) :this()
		{
			Container.Add(this);
		}

		public PR_DocReport() :base()
		{
	
		}
		
		private readonly static string _lng_Ratio;
		
		protected override bool IsDataSourceTypeSupported(object Ds)
		{
			// Accepts PR_ResultArray itself or any subclass.
			return Ds.GetType().IsSubclassOf(typeof(PR_ResultArray)) | Ds.GetType() == typeof(PR_ResultArray);
		}
		
		protected override void BeforeNewRowAdded(DataRow R, IEnumerator enumDoc)
		{
			double PR;
			
			base.BeforeNewRowAdded(R, enumDoc);
			
			// The ratio is looked up by the current document's ID. An ID with no stored ratio
			// gives 0.
			PR = ((PR_ResultArray)(this.DataSource)).GetRatio(((DBDocument)enumDoc.Current).ID);
			
			// Shows one minus the ratio as a percentage. For example, a ratio of 0.25 gives "75.0
			// %", and a missing ratio of 0 gives "100.0 %".
			R["PR_Ratio"] = Strings.Format((1 - PR) * 100, "###0.0") + " %";
			
			R[AlleVia.SMAP.Document.TableReport_NEW.GetNum0ColName("PR_ratio")] = PR;
			
		}
		
		protected override void SetUpColumns(List<int >ignoredColumnIDs)
		{
			
			// The two ratio columns are added before base.SetUpColumns, so they exist when rows
			// are filled.
			this.AddCol("PR_ratio", typeof(String));
			
			this.AddCol(AlleVia.SMAP.Document.TableReport_NEW.GetNum0ColName("PR_ratio"), typeof(Double));

			this.mDT.Columns["PR_ratio"].Caption = _lng_Ratio;
			
			base.SetUpColumns(ignoredColumnIDs);
		}
		
		
	}
}
