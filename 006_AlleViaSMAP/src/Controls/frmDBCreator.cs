/*
 * Builds a fixed-size administrator login dialog entirely in code, with a description label, a
 * user field and a masked password field, plus OK and Cancel buttons. Callers set Description and
 * show the form. After it closes with OK, they read User and Password. The buttons' DialogResult
 * values close the form with that result when it is shown with ShowDialog.
 */
using System.Drawing;
using System.Windows.Forms;
using AlleVia.Common.UserInterfaces.Controls;
using AlleVia.SMAP.Base;

namespace AlleVia.SMAP.Controls
{
	/// <summary>Asks for the user name and password of a database administrator.</summary>
	public class frmDBCreator : Form
	{
		internal LabelC lblDescription;
		internal LabelC lblUser;
		internal LabelC lblPassword;
		internal TextBoxC txtUser;
		internal TextBoxC txtPassword;
		internal ButtonC btnOK;
		internal ButtonC btnCancel;

		public frmDBCreator()
		{
			lblDescription = new LabelC { Location = new Point(12, 12), Size = new Size(316, 64) };
			lblUser = new LabelC { Text = LocalLRS.GetStr("strUser", "#User:", LocalLRS.Lang), Location = new Point(12, 84), AutoSize = true };
			txtUser = new TextBoxC { Name = "txtUser", Location = new Point(120, 82), Size = new Size(208, 21) };
			lblPassword = new LabelC { Text = LocalLRS.GetStr("strPassword", "#Password:", LocalLRS.Lang), Location = new Point(12, 112), AutoSize = true };
			txtPassword = new TextBoxC { Name = "txtPassword", Location = new Point(120, 110), Size = new Size(208, 21), UseSystemPasswordChar = true };
			btnOK = new ButtonC { Text = "OK", DialogResult = DialogResult.OK, Location = new Point(66, 146), Size = new Size(128, 28) };
			btnCancel = new ButtonC { Text = LocalLRS.GetStr("strCancel", "#Cancel", LocalLRS.Lang), DialogResult = DialogResult.Cancel, Location = new Point(200, 146), Size = new Size(128, 28) };
			Controls.AddRange(new Control[] { lblDescription, lblUser, txtUser, lblPassword, txtPassword, btnOK, btnCancel });
			// Enter triggers OK and Esc triggers Cancel, so the dialog can be finished from the
			// keyboard.
			AcceptButton = btnOK;
			CancelButton = btnCancel;
			ClientSize = new Size(340, 186);
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = false;
			MinimizeBox = false;
			StartPosition = FormStartPosition.CenterParent;
			Name = "frmDBCreator";
		}

		/// <summary>The text shown above the fields.</summary>
		public string Description
		{
			get => lblDescription.Text;
			set => lblDescription.Text = value;
		}

		/// <summary>
		/// Both values are trimmed, so leading and trailing spaces are lost: a typed password of "
		/// pw " comes back as "pw".
		/// </summary>
		public string User => txtUser.Text.Trim();
		public string Password => txtPassword.Text.Trim();
	}

	/// <summary>Asks for the name (and folders) of a new database.</summary>
	public class NewDB : NewOracleSchema
	{
		public NewDB()
		{
			// Only the form name, the caption and lblDBName's text change here; all layout and
			// behaviour come from NewOracleSchema.
			Name = "NewDB";
			Text = LocalLRS.GetStr("strNewDB", "#New database", LocalLRS.Lang);
			lblDBName.Text = LocalLRS.GetStr("strNewDBName", "#New database name:", LocalLRS.Lang);
		}
	}
}
