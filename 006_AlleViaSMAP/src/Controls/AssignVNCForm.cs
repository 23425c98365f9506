/*
 * A fixed-size dialog that asks for the last part of a new user node's code. It shows the parent
 * code as a prefix label and, when it loads, fills the box with the report's NewUserNode proposal.
 * It closes with OK only when the entered part is not empty, has no dot and its full code does not
 * exist yet. All texts come from LocalLRS with '#' defaults.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using AlleVia.Common.UserInterfaces.Controls;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Controls;
using AlleVia.SMAP.Document;

namespace AlleVia.SMAP.Controls
{
	/// <summary>
	/// Asks for the code of a new user node below ParentVNC; it offers the first free code and
	/// refuses one that is taken. VNC is the full code ("A.B.3").
	/// </summary>
	public class AssignVNCForm : Form
	{
		/// <summary>
		/// Supplies both the proposed code and the existence check for the full code.
		/// </summary>
		private readonly EditVisNavReport report;
		internal LabelC lblVNC;
		internal LabelC lblParent;
		internal TextBoxC txtVNC;
		internal ButtonC btnOK;
		internal ButtonC btnCancel;

		public AssignVNCForm(EditVisNavReport report)
		{
			this.report = report;
			lblVNC = new LabelC { Text = LocalLRS.GetStr("strVisNavNewCode", "#Code of the new node:", LocalLRS.Lang), Location = new Point(12, 12), AutoSize = true };
			lblParent = new LabelC { Location = new Point(12, 34), Size = new Size(90, 21) };
			txtVNC = new TextBoxC { Name = "txtVNC", Location = new Point(104, 34), Size = new Size(168, 21) };
			btnOK = new ButtonC { Name = "btnOK", Text = "OK", Location = new Point(12, 66), Size = new Size(128, 28) };
			btnCancel = new ButtonC { Text = LocalLRS.GetStr("strCancel", "#Cancel", LocalLRS.Lang), DialogResult = DialogResult.Cancel, Location = new Point(144, 66), Size = new Size(128, 28) };
			btnOK.Click += btnOK_Click;
			Controls.AddRange(new Control[] { lblVNC, lblParent, txtVNC, btnOK, btnCancel });
			// Enter runs the checks in btnOK_Click, and Escape closes with Cancel through
			// btnCancel's DialogResult.
			AcceptButton = btnOK;
			CancelButton = btnCancel;
			ClientSize = new Size(284, 106);
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = false;
			MinimizeBox = false;
			StartPosition = FormStartPosition.CenterParent;
			Text = LocalLRS.GetStr("strVisNavNewNode", "#New node", LocalLRS.Lang);
		}

		/// <summary>
		/// Set this before showing the dialog, since OnLoad reads it; empty means the new node has
		/// no parent.
		/// </summary>
		public string ParentVNC { get; set; } = "";

		/// <summary>
		/// Example: ParentVNC "A.B" and the text " 3 " give "A.B.3"; with an empty parent the
		/// result is just "3".
		/// </summary>
		public string VNC => ParentVNC.Length > 0 ? ParentVNC + "." + txtVNC.Text.Trim() : txtVNC.Text.Trim();

		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad(e);
			lblParent.Text = ParentVNC.Length > 0 ? ParentVNC + "." : "";
			// This is done in OnLoad rather than the constructor, so a ParentVNC set after
			// construction is used.
			txtVNC.Text = report.NewUserNode(ParentVNC, true);
		}

		private void btnOK_Click(object sender, EventArgs e)
		{
			// A dot would add a level of its own. The existence test uses the full code, and
			// returning without a DialogResult keeps the dialog open.
			if (txtVNC.Text.Trim().Length == 0 || txtVNC.Text.Contains(".") || report.UserNodeExists(VNC))
			{
				MsgBox.Create().Show(LocalLRS.GetStr("strVisNavCodeExists", "#This code cannot be used.", LocalLRS.Lang), MessageBoxIcon.Warning, Text);
				return;
			}
			// Setting DialogResult closes the modal dialog with OK.
			DialogResult = DialogResult.OK;
		}
	}
}
