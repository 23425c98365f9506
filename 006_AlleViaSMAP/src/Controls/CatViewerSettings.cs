/*
 * Panel that lets the user choose how the document catalog shows version branches, and turns two
 * radio buttons and a checkbox into one VersionBranchesModeEnum flag value. The constructor
 * restores each control's state through Base.FormSet.GetSet, enables the checkbox only when the
 * united structure is selected, and remembers the resulting mode in _oldValue. Each later check
 * change saves that control through Base.FormSet.SaveSet and raises VersionBranchesChanged only
 * when the computed mode differs from the remembered one. Tooltip text for each control is fetched
 * when the mouse moves over it.
 */
using System;
using System.ComponentModel;
using AlleVia.Common;
using AlleVia.Common.UserInterfaces.Controls;

namespace AlleVia.SMAP.Controls
{
    /// <summary>
    /// Панель управления настройками вида каталога документов 
    /// в окне Каталога.
    /// </summary>
    [ToolboxItem(true)]
    public class CatViewerSettings : ControlC
    {
        // Фиксация исходного значения настройки, проверяемого на признак изменения
        private CatViewer.VersionBranchesModeEnum _oldValue;

        private System.ComponentModel.IContainer components;
        internal RadioButtonC rdbOriginalCategoryStructure;
        internal RadioButtonC rdbUnitedCategoryStructure;
        internal CheckBoxC chkShowCatVersions;
        private System.Windows.Forms.ToolTip myToolTip;
        
        // Событие, возникающее при изменении любой настройки
        public event EventHandler VersionBranchesChanged;

        /// <summary>
        /// Свойство, фиксирующее признак отображения каталога 
        /// в едином объединенном виде с отображением версий
        /// категорий документов
        /// </summary>
        public Boolean ShowUnitedStructure 
        {
            get { return rdbUnitedCategoryStructure.Checked; }
        }

        /// <summary>
        /// Свойство, фиксирующее признак отображения версий каталога 
        /// в объединенном виде, отличном от отображения веток первого уровня
        /// </summary>
        public Boolean ShowAllVersions
        {
            get { return chkShowCatVersions.Checked; }
        }

        /// <summary>
        /// Свойство, фиксирующее настройки, соответствующие 
        /// признакам отображения каталога
        /// </summary>
        public CatViewer.VersionBranchesModeEnum VersionBranchesSetting
        {
            // The checkbox counts only when the united structure is selected. Original selected
            // gives Original whatever the checkbox holds. United with the checkbox cleared gives
            // MergeVersions | MergeLowestBranch. United with it checked gives MergeLowestBranch
            // alone.
            get
            {
                if (ShowUnitedStructure == false)
                {
                    return CatViewer.VersionBranchesModeEnum.Original;
                }
                else// ShowUnitedStructure == true
                {
                    if (ShowAllVersions == false)
                    {
                        return CatViewer.VersionBranchesModeEnum.MergeVersions |
                               CatViewer.VersionBranchesModeEnum.MergeLowestBranch;
                    }
                    else
                    {
                        return CatViewer.VersionBranchesModeEnum.MergeLowestBranch;
                    }
                }
            }
        }

        public CatViewerSettings()
        {
            InitializeComponent();

            // Получение и разопаковка настроек
            Base.FormSet.GetSet(rdbOriginalCategoryStructure);
            Base.FormSet.GetSet(rdbUnitedCategoryStructure); 
            Base.FormSet.GetSet(chkShowCatVersions); 

            // Первичная настройка недоступности флажка характеристик объединения
            chkShowCatVersions.Enabled = rdbUnitedCategoryStructure.Checked;

            // Фиксация исходного состояния настройки
            _oldValue = VersionBranchesSetting;

            // Привязка событий изменения состояния кнопок
            rdbOriginalCategoryStructure.MouseMove += MouseMoveHandler;
            rdbUnitedCategoryStructure.MouseMove += MouseMoveHandler;
            chkShowCatVersions.MouseMove += MouseMoveHandler;
            // These handlers are attached after GetSet and the _oldValue capture, so restoring the
            // saved states does not run SaveSet or raise VersionBranchesChanged.
            rdbOriginalCategoryStructure.CheckedChanged += rdbView_CheckedChanged;
            rdbUnitedCategoryStructure.CheckedChanged += rdbView_CheckedChanged;
            chkShowCatVersions.CheckedChanged += chkShowCatVersions_CheckedChanged;
        }

        // Обработчик Mouse_Move для контрола управления типом объединения версий каталога
        private void MouseMoveHandler(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            // The tooltip key is the control's Name plus "Tooltip", looked up in this type's
            // namespace, with "#" plus the control's text passed as the third argument.
            string keyTooltip = ((System.Windows.Forms.Control) sender).Name;
            myToolTip.SetToolTip((System.Windows.Forms.Control)sender, Singleton<LRS>.Instance[
                                                GetType().Namespace, keyTooltip + "Tooltip", "#" + ((System.Windows.Forms.Control)sender).Text]);
        }

        // Обработчик 
        // изменения состояния переключателей режима отображения каталога документа
        private void rdbView_CheckedChanged(object sender, EventArgs e)
        {
            // Both radio buttons share this handler, so one switch may run it for each button. The
            // _oldValue check in NotifyVersionBranchesChange stops the second call from raising
            // the event again.
            Base.FormSet.SaveSet((RadioButtonC)sender);
            // Disabling the checkbox keeps its checked state, which then takes effect again when
            // the united structure is reselected.
            chkShowCatVersions.Enabled = ShowUnitedStructure;

            NotifyVersionBranchesChange();
        }

        // Обработчик 
        // изменения состояния переключателя режима отображения версий каталога документа
        private void chkShowCatVersions_CheckedChanged(object sender, EventArgs e)
        {
            Base.FormSet.SaveSet((CheckBoxC)sender);

            NotifyVersionBranchesChange();
        }

        // Контроль вызова события при изменении любой настройки
        private void NotifyVersionBranchesChange()
        {
            // Example: with united selected and the checkbox checked, the mode is
            // MergeLowestBranch. Clearing the checkbox gives MergeVersions | MergeLowestBranch,
            // which differs, so the event fires.
            if (_oldValue != VersionBranchesSetting)
            {
                VersionBranchesChanged?.Invoke(this, EventArgs.Empty);
            }
            // This runs even when nothing was raised, so the next comparison always starts from
            // the current mode.
            _oldValue = VersionBranchesSetting;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                // The tooltip was created inside this container, so it is disposed here as well.
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The united button and the checkbox start checked, and the checkbox starts disabled.
        /// These are their states before the constructor calls GetSet.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.rdbOriginalCategoryStructure = new RadioButtonC();
            this.rdbUnitedCategoryStructure = new RadioButtonC();
            this.chkShowCatVersions = new CheckBoxC();
            this.myToolTip = new System.Windows.Forms.ToolTip(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.langRes1)).BeginInit();
            this.SuspendLayout();
            // 
            // langRes1
            // 
            this.langRes1.CallInEndInit = true;
            this.langRes1.ControlClass = "CatViewerSettings";
            // 
            // rdbOriginalCategoryStructure
            // 
            this.rdbOriginalCategoryStructure.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.rdbOriginalCategoryStructure.BackColor = System.Drawing.Color.Transparent;
            this.rdbOriginalCategoryStructure.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.rdbOriginalCategoryStructure.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton;
            this.rdbOriginalCategoryStructure.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.rdbOriginalCategoryStructure.Location = new System.Drawing.Point(5, 3);
            this.langRes1.SetLRSable(this.rdbOriginalCategoryStructure, LRSOption.Yes);
            this.rdbOriginalCategoryStructure.Name = "rdbOriginalCategoryStructure";
            this.rdbOriginalCategoryStructure.Size = new System.Drawing.Size(144, 16);
            this.rdbOriginalCategoryStructure.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.rdbOriginalCategoryStructure.TabIndex = 18;
            this.rdbOriginalCategoryStructure.Text = "#New category structure";
            // 
            // rdbUnitedCategoryStructure
            // 
            this.rdbUnitedCategoryStructure.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.rdbUnitedCategoryStructure.BackColor = System.Drawing.Color.Transparent;
            this.rdbUnitedCategoryStructure.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.rdbUnitedCategoryStructure.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton;
            this.rdbUnitedCategoryStructure.Checked = true;
            this.rdbUnitedCategoryStructure.CheckState = System.Windows.Forms.CheckState.Checked;
            this.rdbUnitedCategoryStructure.CheckValue = "Y";
            this.rdbUnitedCategoryStructure.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.rdbUnitedCategoryStructure.Location = new System.Drawing.Point(5, 24);
            this.langRes1.SetLRSable(this.rdbUnitedCategoryStructure, LRSOption.Yes);
            this.rdbUnitedCategoryStructure.Name = "rdbUnitedCategoryStructure";
            this.rdbUnitedCategoryStructure.Size = new System.Drawing.Size(139, 16);
            this.rdbUnitedCategoryStructure.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.rdbUnitedCategoryStructure.TabIndex = 19;
            this.rdbUnitedCategoryStructure.Text = "#Old category structure";
            // 
            // chkShowCatVersions
            // 
            this.chkShowCatVersions.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.chkShowCatVersions.BackColor = System.Drawing.Color.Transparent;
            this.chkShowCatVersions.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.chkShowCatVersions.Checked = true;
            this.chkShowCatVersions.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkShowCatVersions.CheckValue = "Y";
            this.chkShowCatVersions.Enabled = false;
            this.chkShowCatVersions.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.chkShowCatVersions.Location = new System.Drawing.Point(23, 45);
            this.langRes1.SetLRSable(this.chkShowCatVersions, LRSOption.Yes);
            this.chkShowCatVersions.Name = "chkShowCatVersions";
            this.chkShowCatVersions.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.chkShowCatVersions.Size = new System.Drawing.Size(130, 16);
            this.chkShowCatVersions.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.chkShowCatVersions.TabIndex = 20;
            this.chkShowCatVersions.Text = "#All category versions";
            // 
            // myToolTip
            // 
            this.langRes1.SetLRSable(this.myToolTip, LRSOption.No);
            // 
            // CatViewerSettings
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.Controls.Add(this.rdbOriginalCategoryStructure);
            this.Controls.Add(this.rdbUnitedCategoryStructure);
            this.Controls.Add(this.chkShowCatVersions);
            this.langRes1.SetLRSable(this, LRSOption.Yes);
            this.Name = "CatViewerSettings";
            this.Size = new System.Drawing.Size(216, 70);
            ((System.ComponentModel.ISupportInitialize)(this.langRes1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
