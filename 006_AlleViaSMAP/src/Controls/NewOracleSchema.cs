/*
 * Collects a new schema name and two folders. Each edit to the name or either folder path re-runs
 * ValidateData to enable or disable OK. OK, by click or by Enter in the name box, rejects a name
 * that matches DB_Pattern; otherwise it replaces spaces with underscores, sets IsOK and closes.
 */
using System;
using System.Text.RegularExpressions;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Controls;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;

namespace AlleVia.SMAP.Controls
{
	public partial class NewOracleSchema
	{
		public NewOracleSchema()
		{
			InitializeComponent();
			btnOK.Enabled = ValidateData();
		}

		private void brpDBFolder_BrowsePathChanged()
		{
			btnOK.Enabled = ValidateData();
		}

		private void brpAppDBFolder_BrowsePathChanged()
		{
			btnOK.Enabled = ValidateData();
		}

		private void txtDBName_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if (e.KeyCode == System.Windows.Forms.Keys.Return && btnOK.Enabled)
			{
				btnOK_Click(null, null);
			}
		}

		/// <summary>
		/// Only an accepted OK sets this to true, so it stays false after Cancel.
		/// </summary>
		public bool IsOK;

		private void txtDBName_TextChanged(object sender, EventArgs e)
		{
			btnOK.Enabled = ValidateData();
		}

		private bool ValidateData()
		{
			if (txtDBName.Text.Length == 0)
			{
				return false;
			}
			else
			{
				// A disabled folder picker counts as valid. For example, if brpAppDBFolder is
				// disabled, a name such as "A" only needs the first folder to exist.
				return (AlleVia.SMAP.Base.FileServer.DirectoryExists(brpDBFolder.txtPath.Text) | (brpDBFolder.Enabled == false)) & (FileServer.DirectoryExists(brpAppDBFolder.txtPath.Text) | (brpAppDBFolder.Enabled == false));
			}
		}

		private void btnOK_Click(object sender, EventArgs e)
		{
			if (Regex.IsMatch(txtDBName.Text, DB_Pattern))
			{
				MsgBox.Create().Show(LocalLRS.GetStr("strWrongChar"), System.Windows.Forms.MessageBoxIcon.Asterisk, this.FindForm().Text);
			}
			else
			{
				txtDBName.Text = txtDBName.Text.Replace(" ", "_");
				IsOK = true;
				Close();
			}
		}
	}
}
