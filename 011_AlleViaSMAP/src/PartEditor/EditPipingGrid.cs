/*
 * Binds a grid editor to the Piping list of er.data and supplies piping-specific parts to the
 * EditBCGrid base: the item collection, item loading and cloning. LoadData sets the data source
 * and then calls SetGrid. UpdateView gives unstyled data rows the "PIPING" style and then reruns
 * the resize handler. Validate accepts every input.
 */
using System.ComponentModel;
using System.Diagnostics;

using AlleVia.Common.Streams;
using C1.Win.C1FlexGrid;
using Microsoft.VisualBasic;
using AlleVia.SMAP.Base;

namespace AlleVia.SMAP.PartEditor
{
	public class EditPipingGrid : EditBCGrid
	{
		
		private System.ComponentModel.IContainer components;

		public override void LoadData()
		{
			base.DataSource = er.data.Piping;
			SetGrid();
		}
		
		public override void UpdateView()
		{
			if (!object.ReferenceEquals(this.DataSource, null))
			{
				foreach (Row rr in this.Rows)
				{
					// Only rows below the fixed header rows are styled, and only when they have no
					// style yet, so a style already set on a row is kept.
					if (rr.Index >= this.Rows.Fixed)
					{
						if (object.ReferenceEquals(rr.Style, null))
						{
							rr.Style = this.Styles["PIPING"];
						}
					}
				}
			}
			fxgEdit_Resize(null, null);
		}
		
		public EditPipingGrid()
		{
			InitializeComponent();
		}
		
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		[DebuggerStepThrough()]
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
		}
		protected override Collection colItems
		{
			get { return er.colPipingItems;  }
		}
		protected override void LoadItem(PropItem pi)
		{
			er.LoadPipingItem(pi);
		}
		protected override PropItem CloneItem(PropItem pi)
		{
			// The cast throws InvalidCastException for any item that is not a
			// PipingStream.PipingItem.
			return ((PipingStream.PipingItem)(pi)).Clone();
		}

		public override bool Validate(PART_TYPE pt, LogMan lm)
		{
			return true;
		}
	}
}
