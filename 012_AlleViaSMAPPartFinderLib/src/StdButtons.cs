/*
 * Builds the button bar of a part finder, a user control that drives a product tree (NewVPM) and a
 * parts list (DocumentListView), which the host assigns through VPMControl and PartListControl.
 * The constructor wires each button's Click to a private handler: expand, collapse, reset filters,
 * cycle the sorting mode, switch between tree and list, and open an HTML file for the current
 * category. Setting Category works out the HTML path and enables the open button, and the
 * category's DataChange event repeats that work. OnLoad restores saved button states from the
 * options store under keys built from control names. The first time the control becomes visible,
 * it hooks the form's Closing event to save those states back. VPMControl must be set before load,
 * because OnLoad reads its members.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using AlleVia.Common;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Controls;
using AlleVia.SMAP.Controls.Visibility;
using AlleVia.SMAP.Document;

namespace AlleVia.SMAP.PartFinderLib
{
    /// <summary>Botonera estandar de buscador de componentes</summary>
    [ComVisible(false)]
    public class StdButtons:AlleVia.SMAP.Controls.Visibility.UserControl
	{
        #region Constructor
		public StdButtons()
		{
            // Esta llamada es necesaria para el diseñador.
			InitializeComponent();

			// The handlers are attached here rather than in InitializeComponent.
			chkSorting.Click += new EventHandler( this.btnSorting_Click );
			btnExpandAll.Click += new EventHandler( this.btnExpandAll_Click );
			chkShowParts.Click += new EventHandler( this.chkShowParts_Click );
			btnOpenHTML.Click += new EventHandler( this.btnOpenHTML_Click );
			btnResetAll.Click += new EventHandler( this.btnResetAll_Click );
			btnCollapseAll.Click += new EventHandler(this.btnCollapseAll_Click);

			// Keeps the priority combo stretched up to the open-HTML button with a gap of 4 times
			// Utils.GetScreenRatioX2(). For example, if that returns 1, with btnOpenHTML.Left 204
			// and pcPriority.Left 101, the width becomes 204 - 4 - 101 = 99.
			this.SizeChanged+=new EventHandler((s,e)=>{
                pcPriority.Width = (int)(btnOpenHTML.Left -4*Utils.GetScreenRatioX2() - pcPriority.Left);
			});

        }
        #endregion
        #region Dispose

        protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
        #endregion
        #region Windows Forms Designer generated code

        private System.ComponentModel.IContainer components;

		/// <summary>
		/// Método necesario para admitir el Diseñador. No se puede modificar
		/// el contenido del método con el editor de código.
		/// </summary>
		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
            this.components = new System.ComponentModel.Container();
          System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(StdButtons));
            this.chkShowParts = new AlleVia.SMAP.Base.Controls.ToolTip.Button();
            this.imlButtons = new System.Windows.Forms.ImageList(this.components);
            this.btnOpenHTML = new AlleVia.SMAP.Base.Controls.ToolTip.Button();
            this.btnResetAll = new AlleVia.SMAP.Base.Controls.ToolTip.Button();
            this.btnCollapseAll = new AlleVia.SMAP.Base.Controls.ToolTip.Button();
            this.btnExpandAll = new AlleVia.SMAP.Base.Controls.ToolTip.Button();
            this.paButtons = new System.Windows.Forms.Panel();
            this.chkSorting = new AlleVia.SMAP.Base.Controls.ToolTip.Button();
            this.pcPriority = new PartFinderLib.PriorityCombo();
            ((System.ComponentModel.ISupportInitialize)(this.langRes1)).BeginInit();
            this.paButtons.SuspendLayout();
            this.SuspendLayout();
            // 
            // langRes1
            // 
            this.langRes1.ControlClass = "StdButtons";
            // 
            // chkShowParts
            // 
            this.chkShowParts.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.chkShowParts.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.chkShowParts.AutoCheckOnClick = true;
            this.chkShowParts.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
            this.chkShowParts.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.chkShowParts.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.chkShowParts.Image = ((System.Drawing.Image)(resources.GetObject("chkShowParts.Image")));
            this.chkShowParts.Location = new System.Drawing.Point(228, 3);
            this.langRes1.SetLRSable(this.chkShowParts, AlleVia.Common.LRSOption.Skip);
            this.chkShowParts.MinimumSize = new System.Drawing.Size(20, 20);
            this.chkShowParts.Name = "chkShowParts";
            this.chkShowParts.Size = new System.Drawing.Size(20, 20);
            this.chkShowParts.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeMobile2014;
            this.chkShowParts.TabIndex = 6;
            this.chkShowParts.ToolTipText = "";
            // 
            // imlButtons
            // 
            this.imlButtons.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imlButtons.ImageStream")));
            this.langRes1.SetLRSable(this.imlButtons, AlleVia.Common.LRSOption.Skip);
            this.imlButtons.TransparentColor = System.Drawing.Color.Transparent;
            this.imlButtons.Images.SetKeyName(0, "16_SortingDefault.ico");
            this.imlButtons.Images.SetKeyName(1, "16_SortingAlphabetical.ico");
            this.imlButtons.Images.SetKeyName(2, "16_SortingCustom.ico");
            this.imlButtons.Images.SetKeyName(3, "16_VPMCharacteristics.ico");
            this.imlButtons.Images.SetKeyName(4, "16_VPMList.ico");
            // 
            // btnOpenHTML
            // 
            this.btnOpenHTML.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnOpenHTML.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnOpenHTML.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
            this.btnOpenHTML.Enabled = false;
            this.btnOpenHTML.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnOpenHTML.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.btnOpenHTML.Image = ((System.Drawing.Image)(resources.GetObject("btnOpenHTML.Image")));
            this.btnOpenHTML.Location = new System.Drawing.Point(204, 3);
            this.langRes1.SetLRSable(this.btnOpenHTML, AlleVia.Common.LRSOption.Skip);
            this.btnOpenHTML.Name = "btnOpenHTML";
            this.btnOpenHTML.Size = new System.Drawing.Size(20, 20);
            this.btnOpenHTML.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeMobile2014;
            this.btnOpenHTML.TabIndex = 5;
            this.btnOpenHTML.Tooltip = "#Open HTML file associated with this category";
            this.btnOpenHTML.ToolTipText = "#Open HTML file associated with this category";
            // 
            // btnResetAll
            // 
            this.btnResetAll.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnResetAll.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
            this.btnResetAll.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnResetAll.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.btnResetAll.Image = ((System.Drawing.Image)(resources.GetObject("btnResetAll.Image")));
            this.btnResetAll.Location = new System.Drawing.Point(51, 3);
            this.langRes1.SetLRSable(this.btnResetAll, AlleVia.Common.LRSOption.Skip);
            this.btnResetAll.Name = "btnResetAll";
            this.btnResetAll.Size = new System.Drawing.Size(20, 20);
            this.btnResetAll.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeMobile2014;
            this.btnResetAll.TabIndex = 2;
            this.btnResetAll.ToolTipText = "";
            // 
            // btnCollapseAll
            // 
            this.btnCollapseAll.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnCollapseAll.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
            this.btnCollapseAll.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnCollapseAll.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.btnCollapseAll.Image = ((System.Drawing.Image)(resources.GetObject("btnCollapseAll.Image")));
            this.btnCollapseAll.Location = new System.Drawing.Point(27, 3);
            this.langRes1.SetLRSable(this.btnCollapseAll, AlleVia.Common.LRSOption.Skip);
            this.btnCollapseAll.Name = "btnCollapseAll";
            this.btnCollapseAll.Size = new System.Drawing.Size(20, 20);
            this.btnCollapseAll.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeMobile2014;
            this.btnCollapseAll.TabIndex = 1;
            this.btnCollapseAll.ToolTipText = "";
            // 
            // btnExpandAll
            // 
            this.btnExpandAll.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnExpandAll.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
            this.btnExpandAll.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnExpandAll.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.btnExpandAll.Image = ((System.Drawing.Image)(resources.GetObject("btnExpandAll.Image")));
            this.btnExpandAll.Location = new System.Drawing.Point(3, 3);
            this.langRes1.SetLRSable(this.btnExpandAll, AlleVia.Common.LRSOption.Skip);
            this.btnExpandAll.Name = "btnExpandAll";
            this.btnExpandAll.Size = new System.Drawing.Size(20, 20);
            this.btnExpandAll.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeMobile2014;
            this.btnExpandAll.TabIndex = 0;
            this.btnExpandAll.ToolTipText = "";
            // 
            // paButtons
            // 
            this.paButtons.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.paButtons.Controls.Add(this.btnResetAll);
            this.paButtons.Controls.Add(this.chkShowParts);
            this.paButtons.Controls.Add(this.btnCollapseAll);
            this.paButtons.Controls.Add(this.btnExpandAll);
            this.paButtons.Controls.Add(this.chkSorting);
            this.paButtons.Controls.Add(this.pcPriority);
            this.paButtons.Controls.Add(this.btnOpenHTML);
            this.paButtons.Dock = System.Windows.Forms.DockStyle.Fill;
            this.paButtons.Location = new System.Drawing.Point(0, 0);
            this.langRes1.SetLRSable(this.paButtons, AlleVia.Common.LRSOption.Skip);
            this.paButtons.Name = "paButtons";
            this.paButtons.Size = new System.Drawing.Size(254, 28);
            this.paButtons.TabIndex = 0;
            // 
            // chkSorting
            // 
            this.chkSorting.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.chkSorting.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
            this.chkSorting.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.chkSorting.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.chkSorting.Location = new System.Drawing.Point(75, 3);
            this.langRes1.SetLRSable(this.chkSorting, AlleVia.Common.LRSOption.Normal);
            this.chkSorting.Name = "chkSorting";
            this.chkSorting.Size = new System.Drawing.Size(20, 20);
            this.chkSorting.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeMobile2014;
            this.chkSorting.TabIndex = 3;
            this.chkSorting.ToolTipText = "";
            // 
            // pcPriority
            // 
            this.pcPriority.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.pcPriority.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.pcPriority.DropDownWidth = 112;
            this.pcPriority.FlatStyle = System.Windows.Forms.FlatStyle.Standard;
            this.pcPriority.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.pcPriority.ForeColor = System.Drawing.Color.Black;
            this.pcPriority.ItemHeight = 13;
            this.pcPriority.Location = new System.Drawing.Point(101, 3);
            this.langRes1.SetLRSable(this.pcPriority, AlleVia.Common.LRSOption.StringsAsFunctionKey);
            this.pcPriority.MaxDropDownItems = 10;
            this.pcPriority.Name = "pcPriority";
            this.pcPriority.Size = new System.Drawing.Size(97, 21);
            this.pcPriority.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeMobile2014;
            this.pcPriority.TabIndex = 4;
            // 
            // StdButtons
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.Controls.Add(this.paButtons);
            this.langRes1.SetLRSable(this, AlleVia.Common.LRSOption.Skip);
            this.Name = "StdButtons";
            this.Size = new System.Drawing.Size(254, 28);
            this.VisibleChanged += new System.EventHandler(this.StdButtons_VisibleChanged);
            ((System.ComponentModel.ISupportInitialize)(this.langRes1)).EndInit();
            this.paButtons.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        internal AlleVia.SMAP.Base.Controls.ToolTip.Button btnCollapseAll;
        internal AlleVia.SMAP.Base.Controls.ToolTip.Button btnResetAll;
        internal AlleVia.SMAP.Base.Controls.ToolTip.Button btnOpenHTML;
        internal AlleVia.SMAP.Base.Controls.ToolTip.Button chkShowParts;
        internal AlleVia.SMAP.Base.Controls.ToolTip.Button btnExpandAll;
        internal PriorityCombo pcPriority;

        internal System.Windows.Forms.ImageList imlButtons;
        internal AlleVia.SMAP.Base.Controls.ToolTip.Button chkSorting;
        internal System.Windows.Forms.Panel paButtons;
        #endregion

        #region Variables y propiedades
        /// <summary>Formulario contenedor del componente</summary>
        private Form _myForm;

		/// <summary>
		/// This is static, so the HTML category table is read once and shared by every instance.
		/// </summary>
		protected static HTMLcategorySet dsHTMLcategory = NewHTMLcategorySet();

        /// <summary>Componente que visualiza el árbol de productos</summary>
        protected NewVPM vpmCtr;
		public NewVPM VPMControl
		{
			get{ return this.vpmCtr; }
			set{ this.vpmCtr = value; }
		}

        /// <summary>Componente que visualiza la lista de productos</summary>
        protected DocumentListView parts;
		public DocumentListView PartListControl
		{
			get{ return this.parts; }
			set{ this.parts = value; }
		}

        #region new DB

		/// <summary>Categoria seleccionada</summary>
		private Category _cat;
		/// <summary>
		/// Moves the DataChange subscription from the old category to the new one, so only the
		/// current category triggers OnCategoryChanged; either side may be null.
		/// </summary>
		protected Category cat
		{
			get { return this._cat ; }
			set
			{
				if(this._cat != null) this._cat.DataChange -= new EventHandler(cat_DataChange_NEW);
				this._cat = value;
				if(this._cat != null) this._cat.DataChange += new EventHandler(cat_DataChange_NEW);
			}
		}

		private string oldCatBranch = "";
		[DefaultValue(typeof(Category), null)]
		public Category Category
		{
			get { return this.cat; }
			set
			{
				// Categories are compared by Branch, not by reference, so a different object with
				// the same branch is ignored. A null value, or a branch of null, always passes
				// this test, because the stored branch is never null.
				if(oldCatBranch != value?.Branch)
				{
					oldCatBranch = value?.Branch ?? "";
					cat = value;
                    OnCategoryChanged();
				}
			}
		}

		/// <summary>Ruta del fichero HTML de la categoría seleccionada</summary>
		protected string htmlPath;
		/// <summary>
		/// Resolves the path in this order: GetHTMLCatFilePath for the branch; if that is empty,
		/// the table row for the full branch, then the row for General.GetLastCat of the branch. A
		/// row counts only if FileServer reports that its file exists. A null category or an ID of
		/// zero or less leaves the path empty.
		/// </summary>
		virtual protected void OnCategoryChanged()
		{
			htmlPath = "";
			if(cat != null && cat.ID > 0)
			{
				htmlPath = HTMLcategorySet.GetHTMLCatFilePath(cat.Branch);
				if(string.IsNullOrEmpty(htmlPath))
				{
					var row = dsHTMLcategory.HTMLcategory.FindBycatKey(cat.Branch);
					if(row == null) row = dsHTMLcategory.HTMLcategory.FindBycatKey(General.GetLastCat(cat.Branch));

					if(row != null && FileServer.FileExists(row.filePath)) htmlPath = row.filePath;
				}
			}

			// The button is enabled only when Settings.UseHTML is on and a path was found; the
			// non-short-circuit & evaluates both sides.
			btnOpenHTML.Enabled = Settings.UseHTML & !string.IsNullOrEmpty(htmlPath);
		}
        #endregion


        #endregion

        #region New in Save/Load
        /// <summary>
        /// clave para guardar en el archivo opciones, el estado del botón: chkShowParts
        /// </summary>
        protected string showPartsKey;
        /// <summary>
        /// clave para guardar en el archivo opciones, el estado del botón: chkShowAlternatives
        /// </summary>
        protected string showAlterCharsKey;
        /// <summary>
        /// clave para guardar en el archivo opciones, el estado del botón: chkSorting
        /// </summary>
        protected string sortingTypeKey;
        /// <summary>
        /// Indica si ya se han restaurado los estados guardados de los botones.
        /// </summary>
        protected bool isLoaded = false;
        #endregion

        /// <summary>Crea el conjunto de datos HTML de categorías y lo carga desde el fichero de texto</summary>
		protected static HTMLcategorySet NewHTMLcategorySet()
		{
			var ds = new HTMLcategorySet();
            try
            {
                // Any read error is caught, so the static initializer cannot throw, and the set is
                // returned as it stands.
                ds.readTXT();
            }
            catch (System.Exception) {}
			return ds;
		}

        #region Métodos
        /// <summary>Establece los controles</summary>
		protected void SetShowParts()
		{
			// Sorting, expand and collapse act on the tree, so they are disabled while the list is
			// shown (Checked).
			btnCollapseAll.Enabled	= !chkShowParts.Checked;
			btnExpandAll.Enabled	= !chkShowParts.Checked;
			chkSorting.Enabled		= !chkShowParts.Checked;

            // The chosen view is selected through its parent, which must be a SwitchContainer. If
            // that view is null or its parent is another type, the exception is caught and only
            // the button states and tooltips change.
            Control ctr = null;
			try
			{
				if(chkShowParts.Checked)
				{
					// Image indices are positions in imlButtons: 3 while the list is shown, 4
					// while the tree is shown.
					chkShowParts.Image = imlButtons.Images[3];
					chkShowParts.Tooltip = Singleton<LRS>.Instance["AlleVia.SMAP.PartFinderLib", "paButtonsHidePartsListToolTip", "Hide list"];
					btnResetAll.Tooltip = Singleton<LRS>.Instance["AlleVia.SMAP.PartFinderLib","strResetFilter", "Reset filter"];

					ctr = parts;
				}
				else
				{
					chkShowParts.Image = imlButtons.Images[4];
                    chkShowParts.Tooltip = Singleton<LRS>.Instance["AlleVia.SMAP.PartFinderLib", "paButtonsShowPartsListToolTip", "Show list"];
                    btnResetAll.Tooltip = Singleton<LRS>.Instance["AlleVia.SMAP.PartFinderLib","paButtonsBtnResetAllToolTip", "Reset filter"];

					ctr = vpmCtr;
				}
				((SwitchContainer)ctr.Parent).SelectedControl = ctr;
			}
			catch(Exception){}
		}

        #endregion
        #region Eventos de Controles
        /// <summary>Evento de despliegue del árbol de productos</summary>
        private void btnExpandAll_Click(object sender, EventArgs e)
		{
			// Needs VPMControl to be assigned, as do the collapse and reset handlers.
			vpmCtr.ExpandAll();
		}

        /// <summary>Evento de plegado del árbol de productos</summary>
        private void btnCollapseAll_Click(object sender, EventArgs e)
		{
			vpmCtr.CloseAll();
		}

        /// <summary>Evento de reseteo de ordenación y filtros</summary>
        private void btnResetAll_Click(object sender, EventArgs e)
		{
			// Clears the list's column filters, then resets the tree.
			parts.ResetColumnFilter();
			vpmCtr.ResetAll();
		}


		/// <summary>Evento que llama a la ayuda HTML asociada a la categoría en curso</summary>
		private void btnOpenHTML_Click(object sender, EventArgs e)
		{
			// Does nothing when no path was resolved.
			if(!string.IsNullOrEmpty(htmlPath))
			{
				try
				{
					FileUtils.StartProcess(htmlPath, "");
					// After launching the file, minimizes the host form, if
					// StdButtons_VisibleChanged has found one.
					if(_myForm!=null) _myForm.WindowState = System.Windows.Forms.FormWindowState.Minimized;                    
                }
				catch(Exception ex)
				{
					// On failure, shows a warning with the localized message, the path and the
					// exception text.
					AlleVia.SMAP.Base.Controls.MsgBox.Create().Show(LocalLRS.GetStr("strErrHtmlOpen")+ "\r\n" + htmlPath + "\r\n" + ex.Message, System.Windows.Forms.MessageBoxIcon.Warning, PFCore.AppName);
				}
			}
		}

        /// <summary>Evento que visibiliza el árbol de componentes</summary>
        private void chkShowParts_Click(object sender, EventArgs e)
		{
			this.SetShowParts();
		}
        #endregion

        #region Overrides de comportamiento
        protected override void OnCreateControl()
		{
			base.OnCreateControl ();
         }
        #endregion

		#region CheckBox Sorting
		/// <summary>
		/// Holds the sorting mode 0, 1 or 2. Each value is both an imlButtons image index and a
		/// CheckState passed to the tree (Unchecked, Checked, Indeterminate).
		/// </summary>
		private int _sortingSemaphor = 0;
		private int sortingSemaphor
		{
			get { return _sortingSemaphor; }
			set
			{
				_sortingSemaphor = value;
				// Wraps values above 2 back to 0: a click while at 2 sets 3, which is stored as 0.
				if(_sortingSemaphor > 2)
				{
					_sortingSemaphor = 0;
				}
				chkSorting.Image = imlButtons.Images[_sortingSemaphor];
                vpmCtr.SortingType = (CheckState)_sortingSemaphor;
                // The tooltip key carries the state number, e.g. paButtonsSortingToolTip1, and its
                // default is an empty string.
                chkSorting.Tooltip = Singleton<LRS>.Instance["AlleVia.SMAP.PartFinderLib", "paButtonsSortingToolTip" + _sortingSemaphor.ToString(), ""];
			}
		}

        /// <summary>Evento de cambio de ordenación</summary>
        private void btnSorting_Click(object sender, EventArgs e)
		{
			// Each click moves one step; the setter then applies the image, the tree's sorting and
			// the tooltip.
			this.sortingSemaphor += 1;
		}
		#endregion

		#region OnLoad
		/// <summary>Evento de carga</summary>
		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad (e);

            // OnLoad can run again; this guard keeps states restored once from being reloaded over
            // later changes.
            if (isLoaded) return;

            // Claves para guardar el estado de los botones
            showPartsKey = this.Name + "." + chkShowParts.Name;
            // Reads the tree's ctrlShowAlternatives, so VPMControl must already be set here.
            showAlterCharsKey = this.Name + "." + VPMControl.ctrlShowAlternatives.Name;
            sortingTypeKey = this.Name + "." + chkSorting.Name;

            // Restaura los estados guardados
            chkShowParts.Checked = Convert.ToBoolean(FormSet.GetIt2(Branding.AppName, this.showPartsKey, Convert.ToString(chkShowParts.Checked)));
            // Values are stored as text under the application name and key. The current state is
            // passed as the default, so a missing entry changes nothing; sorting defaults to "0",
            // and a stored number above 2 wraps to 0 in the setter.
            VPMControl.ShowAltChecked = Convert.ToBoolean(FormSet.GetIt2(Branding.AppName, this.showAlterCharsKey, Convert.ToString(VPMControl.ShowAltChecked)));
            sortingSemaphor = Convert.ToInt32(FormSet.GetIt2(Branding.AppName, this.sortingTypeKey, "0"));

            // Asigna estados
            SetShowParts();

			btnCollapseAll.Tooltip =  Singleton<LRS>.Instance["AlleVia.SMAP.PartFinderLib", "paButtonsBtnCollapseAllToolTip", "Collapse"];
			btnExpandAll.Tooltip =  Singleton<LRS>.Instance["AlleVia.SMAP.PartFinderLib", "paButtonsBtnExpandAllToolTip", "Expand"];
			btnOpenHTML.Tooltip =  Singleton<LRS>.Instance["AlleVia.SMAP.PartFinderLib", "paButtonsBtnOpenHTMLToolTip", "Open HTML/PDF"];            

            // Set only after every restore step has run.
            isLoaded = true;
		}
		#endregion

		#region DataChange events
		/// <summary>
		/// Raised by the current category only (see cat), and recomputes the HTML path and button
		/// state.
		/// </summary>
		private void cat_DataChange_NEW(object sender, EventArgs e)
		{
			OnCategoryChanged();
		}
		#endregion

		/// <summary>Muestra la lista visualizando la barra de botones, en lugar del árbol.</summary>
		public void ShowPartsList()
		{
			// The check state is set in code, not through the Click handler, so SetShowParts is
			// called directly.
			chkShowParts.Checked = true;
			SetShowParts();
		}

		private void StdButtons_VisibleChanged(object sender, EventArgs e)
		{
			// Looks up the form once, the first time the control is visible while none is stored;
			// & evaluates both operands.
			if(_myForm == null & Visible)
			{
				_myForm = FindForm();
				if(_myForm != null)
				{
					// Saves the states on Closing under the keys built in OnLoad; sorting is saved
					// as its number 0–2.
					_myForm.Closing+=new System.ComponentModel.CancelEventHandler((s,arg)=>
					{
                        // guarda los estados de los botones cuando se cierra Part Finder
						FormSet.SaveIt(Branding.AppName, this.showPartsKey, Convert.ToString(chkShowParts.Checked));
						FormSet.SaveIt(Branding.AppName, this.sortingTypeKey, Convert.ToString(this.sortingSemaphor));
                        FormSet.SaveIt(Branding.AppName, this.showAlterCharsKey, Convert.ToString(VPMControl.ShowAltChecked));
					});
				}
			}
		}
	}
}
