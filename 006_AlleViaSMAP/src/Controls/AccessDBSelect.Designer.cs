using System;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Controls;
using static AlleVia.SMAP.Base.DB.Administrative;
using System.IO;
using System.Reflection;
using AlleVia.SMAP.Base.DB.Executive;

namespace AlleVia.SMAP.Controls
{

	/// <summary>
	/// Управление под используемые БД MS Access в качестве БД
	/// </summary>	
	public class AccessDBSelect : dbSelect
	{
		internal AlleVia.Common.UserInterfaces.Controls.LabelC lblPath;



		internal ctrBrowsePath bpAcc;

		/// <summary>
		/// Конструктор класса
		/// </summary>
		public AccessDBSelect()
		{			
			InitializeComponent();
			this.bpAcc.Fired += new ctrBrowsePath.FiredEventHandler(bpAcc_Fired);
			flexDbs.Rows.MinSize = (int)(15 * AlleVia.SMAP.Base.Utils.GetScreenRatioY2());
			lblPath.Text = LocalLRS.GetStr("strPath");
            //  Выравнивание для сближения таблиц в горизонтали
            lblDbs.Top = lblUGS.Top;
            flexDbs.Top = this.brpUGS.Top;
            this.SizeChanged += delegate(object s, EventArgs e) 
            { 
                tlbMain.Width = this.Width - 2 * tlbMain.Left;
            };
		}
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.bpAcc = new AlleVia.SMAP.Controls.ctrBrowsePath();
            this.lblPath = new AlleVia.Common.UserInterfaces.Controls.LabelC();
            ((System.ComponentModel.ISupportInitialize)(this.flexDbs)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.langRes1)).BeginInit();
            this.SuspendLayout();
            // 
            // lblDbs
            // 
            this.lblDbs.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.langRes1.SetLRSable(this.lblDbs, AlleVia.Common.LRSOption.Control);
            this.lblDbs.Size = new System.Drawing.Size(57, 16);
            // 
            // flexDbs
            // 
            this.langRes1.SetLRSable(this.flexDbs, AlleVia.Common.LRSOption.Don_t_Store);
            this.flexDbs.Rows.Count = 10;
            this.flexDbs.Rows.DefaultSize = 20;
            this.flexDbs.Rows.Fixed = 0;
            this.flexDbs.TabIndex = 3;
            // 
            // tlbMain
            // 
            this.tlbMain.ButtonSize = new System.Drawing.Size(60, 60);
            this.langRes1.SetLRSable(this.tlbMain, AlleVia.Common.LRSOption.Control);
            this.langRes1.SetLRSable(this.tbNew, AlleVia.Common.LRSOption.Control);
            this.langRes1.SetLRSable(this.tbWorking, AlleVia.Common.LRSOption.Control);
            this.langRes1.SetLRSable(this.tbDelete, AlleVia.Common.LRSOption.Control);
            // 
            // txtDB
            // 
            this.txtDB.Border.Class = "TextBoxBorder";
            this.txtDB.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.langRes1.SetLRSable(this.txtDB, AlleVia.Common.LRSOption.Don_t_Store);
            this.txtDB.TabIndex = 4;
            // 
            // lblWorkingDB
            // 
            this.lblWorkingDB.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.langRes1.SetLRSable(this.lblWorkingDB, AlleVia.Common.LRSOption.Control);
            this.lblWorkingDB.Size = new System.Drawing.Size(94, 16);
            this.lblWorkingDB.TabIndex = 3;
            // 
            // lblUGS
            // 
            this.lblUGS.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.langRes1.SetLRSable(this.lblUGS, AlleVia.Common.LRSOption.Control);
            this.lblUGS.Size = new System.Drawing.Size(109, 16);
            // 
            // brpUGS
            // 
            this.langRes1.SetLRSable(this.brpUGS, AlleVia.Common.LRSOption.Don_t_Store);
            this.brpUGS.TabIndex = 6;
            // 
            // langRes1
            // 
            this.langRes1.ControlClass = "AccessDBSelect";
            // 
            // bpAcc
            // 
            this.bpAcc.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.bpAcc.BackColor = System.Drawing.Color.Transparent;
            this.bpAcc.BrowseStyle = AlleVia.SMAP.Controls.ctrBrowsePath.browseStyle.bpPath;
            this.bpAcc.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.bpAcc.Location = new System.Drawing.Point(12, 52);
            this.langRes1.SetLRSable(this.bpAcc, AlleVia.Common.LRSOption.Control);
            this.bpAcc.Name = "bpAcc";
            this.bpAcc.RootDir = null;
            this.bpAcc.Size = new System.Drawing.Size(383, 21);
            this.bpAcc.strStartPath = null;
            this.bpAcc.TabIndex = 2;
            // 
            // lblPath
            // 
            this.lblPath.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblPath.BackColor = System.Drawing.Color.Transparent;
            this.lblPath.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblPath.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.lblPath.Location = new System.Drawing.Point(16, 30);
            this.langRes1.SetLRSable(this.lblPath, AlleVia.Common.LRSOption.Control);
            this.lblPath.Name = "lblPath";
            this.lblPath.Size = new System.Drawing.Size(24, 16);
            this.lblPath.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.lblPath.TabIndex = 1;
            this.lblPath.Text = "Path";
            // 
            // AccessDBSelect
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.BackColor = System.Drawing.Color.Transparent;
            this.Controls.Add(this.bpAcc);
            this.Controls.Add(this.lblPath);
            this.langRes1.SetLRSable(this, AlleVia.Common.LRSOption.Control);
            this.Name = "AccessDBSelect";
            this.Controls.SetChildIndex(this.flexDbs, 0);
            this.Controls.SetChildIndex(this.tlbMain, 0);
            this.Controls.SetChildIndex(this.txtDB, 0);
            this.Controls.SetChildIndex(this.lblWorkingDB, 0);
            this.Controls.SetChildIndex(this.lblUGS, 0);
            this.Controls.SetChildIndex(this.brpUGS, 0);
            this.Controls.SetChildIndex(this.lblPath, 0);
            this.Controls.SetChildIndex(this.lblDbs, 0);
            this.Controls.SetChildIndex(this.bpAcc, 0);
            ((System.ComponentModel.ISupportInitialize)(this.flexDbs)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.langRes1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #region dbSelect abstract implmentation
        /// <summary>
        /// Инициализация
        /// </summary>
        /// <param name="aserver">Поле ввода Сервер БД</param>
        /// <param name="atyp">Определение типа БД</param>
        /// <param name="dbname">БД</param>
        /// <param name="aSTDProps">Имена Станданртных полей</param>
        /// <param name="isServerLocal">Флаг: БД на локальном компьютере</param>
        public override void SetUp(string aserver, AlleVia.SMAP.Base.DB.Executive.DBType atyp, string dbname, I_PropArray aSTDProps,bool isServerLocal=false)
		{
			if(!string.IsNullOrEmpty(dbname))
			{
				this.bpAcc.txtPath.Text = FileServer.GetParentFolderName(dbname);
				GetList(false);
				Accessdbcreator cr = new Accessdbcreator();
				if(DBInfo.DBName != dbname)
				{
					DBInfo.SetNewDBInfo("",dbname,atyp,"appuser","<db-password>","","","",true,true);
					UseNewDBInfo();
				}
				else
				{
					TestConn();
				}
				
			}
			base.SetUp(aserver, atyp, dbname, aSTDProps,isServerLocal);
			GetList(false);
			if(!string.IsNullOrEmpty(DBName.Trim()))
			{
				FillLangs();				
			}
		}

		private void AccessLoad()
		{
			if(!string.IsNullOrEmpty(DBName))
			{
				this.bpAcc.txtPath.Text = FileServer.GetParentFolderName(DBName);
                m_LoadACC(bpAcc.Text);
			}
			else
			{
				try
				{
					if(!string.IsNullOrEmpty(this.bpAcc.txtPath.Text.Trim()))
						m_LoadACC(bpAcc.Text);
					else
					{
						m_select = -1;
						flexDbs.Clear();
						flexDbs.Rows.Count = 0;
					}
				}
				catch(Exception)
				{
				}
			}
			bpAcc.strStartPath = this.bpAcc.txtPath.Text;
			onSelect();
			if(!string.IsNullOrEmpty(DBName))
				CreateGuidDB(FileServer.GetParentFolderName(DBName));
		}

		private void m_LoadACC(string folder)
		{
			flexDbs.BeginInit();
			flexDbs.Clear();
			flexDbs.Rows.Count = 0;
			foreach(string s in FileServer.RecurseTree(folder,true,false,new string[]{"mdb","guid"}))
			{
				int ver = BaseDBInfo.GetGuidDbVersionFromName(FileServer.GetFileName(s));
				if(ver > 0)
				{
					m_GUIDDbList.Add(ver);
					if(ver == 95)
					{
						m_GUIDDBName = s;
					}
				}
				else
				{
					flexDbs.AddItem(s);
				}
			}
			flexDbs.Sort(C1.Win.C1FlexGrid.SortFlags.Ascending, 0);
			for(int i = 0;i <= flexDbs.Rows.Count -1;i++)
			{
				if(Convert.ToString(flexDbs.Rows[i][0]).ToUpper() == DBName.ToUpper())
					m_select = i;
			}

			if(FileServer.DirectoryExists(folder))
				this.tbNew.Enabled = true;
			if(m_select != -1)
				flexDbs.Select(m_select,0);

			flexDbs.EndInit();
			flexDbs.Refresh();
		}

		private void bpAcc_Fired()
		{
			if(bpAcc.strStartPath != bpAcc.txtPath.Text && FileServer.DirectoryExists(this.bpAcc.txtPath.Text))
			{
				m_select = -1;
				bpAcc.strStartPath = this.bpAcc.txtPath.Text;
				m_LoadACC(bpAcc.txtPath.Text);
				onSelect();
			}
		}

		/// <summary>
		/// Заполнение списка доступных языков
		/// </summary>
		protected override void FillLangs()
		{
			Accessdbcreator Acccr = new Accessdbcreator();
			SetLanguages(Acccr.GetLanguages("", m_DBName, true), Acccr.GetDefaultLang("", m_DBName, true));
		}

		/// <summary>
		/// Заполнение списка доступных языков с параметрами
		/// </summary>
		/// <param name="_server">БД Сервер</param>
		/// <param name="_dbname">БД</param>
		protected override void FillLangs(string _server, string _dbname)
		{
			Accessdbcreator Acccr = new Accessdbcreator();
			SetLanguages(Acccr.GetLanguages("", m_DBName, true), Acccr.GetDefaultLang("", m_DBName, true));
		}

		protected override void GetList(bool verbose)
		{
			base.GetList(verbose);
			AccessLoad();
			tbNew.Enabled = true;
		}

		/// <summary>
		/// Обработка создания новой БД
		/// </summary>
		/// <param name="UseUGS">Использовать настройки из файла AppDB.UGS</param>
		/// <param name="AppDBPath">Результат - путь к файлу, описывающему размещение общих ресурсов для данной БД</param>
		/// <returns>Флаг успешности выполнения операции</returns>
		protected override bool OnNewDB(bool UseUGS, ref string AppDBPath)
		{
			NewDB db = new NewDB();
			onBeforeNewDatabase();
			string fld = "";
			if(!string.IsNullOrEmpty(this.bpAcc.txtPath.Text))
			{
				string s = this.bpAcc.txtPath.Text;
				UriPath uri = new UriPath(s);
				fld =s + uri.fm.Delimiter;
			}
			else if(!string.IsNullOrEmpty(this.DBName))
			{
				string s = FileServer.GetParentFolderName(DBName);
				UriPath uri = new UriPath(s);
				fld =s + uri.fm.Delimiter;
			}
			db.brpDBFolder.txtPath.Text = fld;
			if(UseUGS)
				db.brpAppDBFolder.txtPath.Text = fld;
			db.brpAppDBFolder.Enabled = UseUGS;
			db.lblAppDBFolder.Enabled = UseUGS;
			db.Icon = this.FindForm().Icon;
			db.ShowDialog();
			if(db.IsOK)
			{
				AppDBPath = db.brpAppDBFolder.txtPath.Text;
				try
				{
					fld = FileServer.BuildPath(db.brpDBFolder.txtPath.Text,db.txtDBName.Text);
					if(!fld.ToUpper().EndsWith(".MDB"))
						fld += ".mdb";
					if(FileServer.FileExists(fld))
					{
						if(MsgBox.Create().Show(LocalLRS.GetStr("dboDBExists"),System.Windows.Forms.MessageBoxButtons.YesNo,System.Windows.Forms.MessageBoxIcon.Question,FindForm().Text) != System.Windows.Forms.DialogResult.Yes)
							return false;
					}
					FileServer.Copy(FileServer.BuildPath(Directory.GetParent(Assembly.GetExecutingAssembly().Location).FullName,"template.db"),fld,true);
					FileServer.ClearReadOnly(fld);
				}
				catch(Exception)
				{
					MsgBox.Create().Show(LocalLRS.GetStr("strCannotCreateDB") + " [ " + fld + " ]",System.Windows.Forms.MessageBoxIcon.Warning,this.FindForm()?.Text);
					return false;
				}
				m_DBName = fld;
				this.txtDB.Text = fld;
				this.bpAcc.txtPath.Text = FileServer.GetParentFolderName(DBName);
				m_GUIDDbList.Clear();
				AccessLoad();
				ChangeContext(false);
				OnDatabaseChanged();
				CreateGuidDB(FileServer.GetParentFolderName(fld));
				return true;
			}
			return false;	
		}

		private void CreateGuidDB(string directory)
		{
			Accessdbcreator cr = new Accessdbcreator();
			cr.CreateGuidDB(directory);

		}

		/// <summary>
		/// Определение полного пути к БД выбранного в списке
		/// </summary>
		/// <returns>Абсолютный путь к базе данных</returns>
		protected override string GetFullDbName()
		{
			return Convert.ToString(flexDbs[flexDbs.Row,0]);
		}

		/// <summary>
		/// Выполняет обновление списка БД
		/// </summary>
		/// <returns>Флаг успешности выполнения</returns>
		protected override bool GetDBList()
		{
			AccessLoad();
			return true;
		}

		/// <summary>
		/// Тест доступности указанной БД
		/// </summary>
		/// <param name="aserver">В случае БД MS Access фактически равен "" и не используется</param>
		/// <param name="aName">БД</param>
		/// <returns>Результат проверки БД</returns>
        public override AlleVia.SMAP.Base.DB.Administrative.eDBtestResult TestDB(string aserver, string aName)
		{
			Accessdbcreator a = new Accessdbcreator();
			return a.Testdb("",false,aName);
		}

		/// <summary>
		/// Удаление базы данных
		/// </summary>
		/// <param name="aserver">В случае БД MS Access фактически равен "" и не используется</param>
		/// <param name="aName">Полное имя базы данных</param>
		/// <param name="errs">Получение описаний возможных ошибок</param>
		/// <returns>Флаг успешности выполнения</returns>
		protected override bool DropDB(string aserver, string aName,ref string errs)
		{
			return new Accessdbcreator().DropDatabase(aName,ref errs);
		}

		/// <summary>
		/// Построение полного имени файла UGS - Файл настроек общего хранилища ( UserGlobalStorage )
		/// </summary>
		/// <returns>Полный путь к файлу</returns>
		protected override string GetUGS()
		{
			if(!string.IsNullOrEmpty(this.brpUGS.txtPath.Text))
				return FileServer.GetUNC(FileServer.BuildPath(this.brpUGS.txtPath.Text,DBTyp.ToString() + "_" + FileServer.GetFileNameWithoutExtension(DBName) + "AppDB.ugs"));
			return "";
		}
        #endregion
    }
}
