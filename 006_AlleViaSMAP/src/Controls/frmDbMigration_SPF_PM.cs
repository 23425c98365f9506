/*
 * Shows the server and database names passed in, and on Start creates the target database and then
 * copies tables from the source into it while updating the progress bar. CopyTables runs only if
 * CreateDB returns true. A creation failure or any exception shows a message box and leaves the
 * dialog open. Success sets DialogResult to OK and closes, and Cancel sets Cancel and closes.
 */
using System;
using System.Windows.Forms;
using AlleVia.Common.UserInterfaces.Controls;
using AlleVia.SMAP.Base.DB.Executive;
using AlleVia.SMAP.Base.DB;
using AlleVia.SMAP.Base.Controls;

namespace AlleVia.SMAP.Controls
{
    public partial class frmDbMigration_SPF_PM : FormC
    {
        /// <summary>
        /// Kept from the constructor for CreateDB and CopyTables; user and password are the admin
        /// credentials used both for profile creation and for the table copy.
        /// </summary>
        string server;
        string sourceDb;
        string targetDb;
        string user;
        string password;

        public frmDbMigration_SPF_PM(string serverName, string sourceDbName, string targetDbName, string adminUsername, string adminPassword)
        {
            InitializeComponent();
            this.server = serverName;
            this.sourceDb = sourceDbName;
            this.targetDb = targetDbName;
            this.user = adminUsername;
            this.password = adminPassword;

            this.lblServerNameValue.Text = this.server;
            this.lblSourceDbValue.Text = this.sourceDb;
            this.lblTargetDbValue.Text = this.targetDb;
        }

        private void btnStartMigration_Click(object sender, EventArgs e)
        {
            try
            {
                //Create new database in target
                bool result=  CreateDB();

                if (!result)
                {
                    MsgBox.Create().Show("Impossible to create DB.", MessageBoxIcon.Error, "DB Migration");
                    return;
                }

                Base.DB.DBMigration m = new Base.DB.DBMigration();
                m.ProgressChanged += Migration_ProgressChanged;
                // server is passed by ref, so this call may rewrite the stored server name that
                // any later click will use.
                var instance = Administrative.GetNormalizedLocalInstanceString(ref this.server);
                m.CopyTables(this.sourceDb, this.targetDb, instance,this.user,this.password);
            }
            catch (Exception err)
            {
                MsgBox.Create().Show(err.ToString(), MessageBoxIcon.Error, "DB Migration");
                return;
            }

            // Reached only after a successful copy.
            this.DialogResult = DialogResult.OK;        
            this.Close();
        }

      
        /// <summary>
        /// Maximum is assigned before Value so each new Value is applied against the updated range.
        /// </summary>
        private void Migration_ProgressChanged(Base.DB.DBMigration.Progress progress)
        {
            pbMigration.Maximum = progress.Max;
            pbMigration.Value = progress.Current;
            pbMigration.Text = progress.Description;
        }

        private bool CreateDB()
        {
            string tempdbName = "";
            Mssqldbcreator mssqlDbCreator = new Mssqldbcreator();
            // Strips a leading "xsmp95_" prefix, so "xsmp95_plant" is created as "plant"; other
            // names pass through unchanged.
            string localdbName = targetDb.StartsWith("xsmp95_") ? targetDb.Substring("xsmp95_".Length) : targetDb;
            bool islocal = Administrative.IsLocalServer(server);
            // If the first attempt fails, a profile is created with the admin credentials and
            // creation is retried once; failure at either step returns false.
            if (!mssqlDbCreator.CreateDB(server, localdbName,ref tempdbName, islocal))
            {
                var result = mssqlDbCreator.CreateProfile(server, islocal,user,password);
                if (result != Defaultdbcreatorerr.noerror)
                    return false;
                if (!mssqlDbCreator.CreateDB(server, localdbName,ref tempdbName, islocal))
                   return false;

                return true;
            }
            else
                return true;
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }
    }
}
