/*
 * On load it fills a scrolling panel with one 160 by 160 Preview, captioned with the part name,
 * for each visible ID of DocumentListView. When shown, it scrolls to the preview of the selected
 * ID. DocumentListView must be set before the form loads.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Controls;
using AlleVia.SMAP.Document;

namespace AlleVia.SMAP.PartFinderLib
{
	/// <summary>The previews of all documents the list shows, side by side, opened on the selected one.</summary>
	[System.Runtime.InteropServices.ComVisible(false)]
	public class QuickViewForm : Form
	{
		protected readonly FlowLayoutPanel flpPreviews = new FlowLayoutPanel { Dock = DockStyle.Fill, AutoScroll = true };

		public I_DocumentListViewer DocumentListView { get; set; }
		public Preview.StyleEnum PreviewStyle { get; set; }

		public QuickViewForm()
		{
			Controls.Add(flpPreviews);
			ClientSize = new Size(560, 420);
			StartPosition = FormStartPosition.CenterParent;
			ShowInTaskbar = false;
			Text = PFCore.AppName;
		}

		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad(e);
			// Controls.Clear does not dispose, so previews from an earlier load are disposed
			// first.
			foreach (Control c in flpPreviews.Controls) c.Dispose();
			flpPreviews.Controls.Clear();
			// Documents are taken by ID from the data source of the list's report.
			var docs = (I_DocEnumerable)DocumentListView.DataSource.DataSource;
			foreach (int id in DocumentListView.GetVisibleIDs())
			{
				var doc = (DBDocument)docs[id];
				var pv = new Preview { Size = new Size(160, 160), Document = doc };
				pv.Controls.Add(new Label { Dock = DockStyle.Bottom, Text = doc.PartName, TextAlign = ContentAlignment.MiddleCenter });
				flpPreviews.Controls.Add(pv);
			}
		}

		/// <summary>Opens on the part selected in the list.</summary>
		protected override void OnShown(EventArgs e)
		{
			base.OnShown(e);
			foreach (Preview pv in flpPreviews.Controls)
				if (pv.Document.ID == DocumentListView.SelectedID) flpPreviews.ScrollControlIntoView(pv);
		}
	}
}
