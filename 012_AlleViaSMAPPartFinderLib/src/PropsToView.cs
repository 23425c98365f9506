/*
 * A dialog that lists the property rows of PropertyStorage in their default view order, with a
 * check for each Visible flag. On OK it writes the checks back and accepts the changes.
 * PropertyStorage must be set before the dialog loads.
 */
using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Document;

namespace AlleVia.SMAP.PartFinderLib
{
	/// <summary>Chooses which properties of a property storage are shown (checked) in the lists or the details.</summary>
	[System.Runtime.InteropServices.ComVisible(false)]
	public class PropsToView : AlleVia.Common.UserInterfaces.Controls.FormC
	{
		protected readonly CheckedListBox clbProps = new CheckedListBox { Dock = DockStyle.Fill, CheckOnClick = true };
		protected readonly Button btnOK = new Button { Dock = DockStyle.Bottom, Text = "OK", DialogResult = DialogResult.OK };

		public PropertyStorage PropertyStorage { get; set; }

		public PropsToView(string helpProject, string helpKeyword)
		{
			Controls.Add(clbProps);
			Controls.Add(btnOK);
			AcceptButton = btnOK;
			ClientSize = new Size(300, 400);
			StartPosition = FormStartPosition.CenterParent;
			ShowInTaskbar = false;
			if (!DesignMode)
				Initialize(LocalLRS.CreateILRSx(), BaseSettings.SettingsManagerRoaming, Settings.CreateHelpSettings(helpProject, helpKeyword));
		}

		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad(e);
			clbProps.Items.Clear();
			// Item i matches DefaultView row i. OnClosed writes back by that index, so the view
			// order must stay the same while the dialog is open.
			foreach (DataRowView rv in PropertyStorage.Prop.DefaultView)
			{
				var row = (PropertyStorageSet.PropRow)rv.Row;
				clbProps.Items.Add(row.DisplayName, row.Visible);
			}
		}

		protected override void OnClosed(EventArgs e)
		{
			base.OnClosed(e);
			// Any other close leaves the storage untouched.
			if (DialogResult != DialogResult.OK) return;
			for (int i = 0; i < clbProps.Items.Count; i++)
				((PropertyStorageSet.PropRow)PropertyStorage.Prop.DefaultView[i].Row).Visible = clbProps.GetItemChecked(i);
			PropertyStorage.AcceptChanges();
		}
	}
}
