/*
 * Shows an All checkbox and up to eight type checkboxes that filter CAD documents by file
 * extension, and reports the user's choice both as an event and as a collection. SetByCAD labels
 * the type boxes from CADMan.strExtensions, hides the unused ones and pre-checks a default set.
 * GetFilter later reads back the selected extensions. FilterSizeChanged lays out only the boxes
 * whose Tag is "Y", in a row or a column, and runs on resize, on validation and on orientation or
 * count changes. Checking All copies its state onto every type box, while the shared flag
 * bAllIsChanged mutes the per-box events so that only one FilterChanged is raised.
 */
using System;
using System.Linq;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using static AlleVia.SMAP.Base.Cad.CadServer;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Cad;
namespace AlleVia.SMAP.Controls
{
    /// <summary>
    /// ChkCounts is the number of layout slots and includes the All box, so the control's width or
    /// height is divided by it even when fewer boxes are visible.
    /// </summary>
    [System.ComponentModel.ToolboxItem(true)]
    public class ctrCADFilter : Common.UserInterfaces.Controls.ControlC
  {
        /// <summary>
        /// SizeChanged is hooked before InitializeComponent, so resizing inside it already runs
        /// FilterSizeChanged; that pass moves nothing, because no box has Tag "Y" until SetByCAD
        /// runs.
        /// </summary>
        public ctrCADFilter() : base()
        {
            SizeChanged += CADFilter_SizeChanged;

            //This call is required by the Windows Form Designer.
            InitializeComponent();
        }

        //UserControl overrides dispose to clean up the component list.
        protected override void Dispose(bool disposing)
        {
            if (disposing && components is object)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        //Required by the Windows Form Designer

        private Common.UserInterfaces.Controls.CheckBoxC _chkAll;

        /// <summary>
        /// The setter unhooks CheckedChanged from the old box before hooking the new one, so
        /// replacing the box never leaves two boxes wired to the same handler; every chkTypeN
        /// property below follows the same pattern.
        /// </summary>
        internal Common.UserInterfaces.Controls.CheckBoxC chkAll
        {
            get
            {
                return _chkAll;
            }

            set
            {
                if (_chkAll is object)
                {
                    _chkAll.CheckedChanged -= chkAll_CheckedChanged;
                }

                _chkAll = value;
                if (_chkAll is object)
                {
                    _chkAll.CheckedChanged += chkAll_CheckedChanged;
                }
            }
        }

        private System.ComponentModel.Container components = null;
        /// <summary>
        /// Members are declared in the same order as System.Windows.Forms.Orientation, so the casts
        /// in Orientation map Horizontal to Horizontal and Vertical to Vertical.
        /// </summary>
        public enum OrientationStyle
        {
            Horizontal,
            Vertical
        }

        private Common.UserInterfaces.Controls.CheckBoxC _chkType1;

        internal Common.UserInterfaces.Controls.CheckBoxC chkType1
        {
            get
            {
                return _chkType1;
            }

            set
            {
                if (_chkType1 is object)
                {
                    _chkType1.CheckedChanged -= chkType1_CheckedChanged;
                }

                _chkType1 = value;
                if (_chkType1 is object)
                {
                    _chkType1.CheckedChanged += chkType1_CheckedChanged;
                }
            }
        }

        private Common.UserInterfaces.Controls.CheckBoxC _chkType2;

        internal Common.UserInterfaces.Controls.CheckBoxC chkType2
        {
            get
            {
                return _chkType2;
            }

            set
            {
                if (_chkType2 is object)
                {
                    _chkType2.CheckedChanged -= chkType2_CheckedChanged;
                }

                _chkType2 = value;
                if (_chkType2 is object)
                {
                    _chkType2.CheckedChanged += chkType2_CheckedChanged;
                }
            }
        }

        private Common.UserInterfaces.Controls.CheckBoxC _chkType3;

        internal Common.UserInterfaces.Controls.CheckBoxC chkType3
        {
            get
            {
                return _chkType3;
            }

            set
            {
                if (_chkType3 is object)
                {
                    _chkType3.CheckedChanged -= chkType3_CheckedChanged;
                }

                _chkType3 = value;
                if (_chkType3 is object)
                {
                    _chkType3.CheckedChanged += chkType3_CheckedChanged;
                }
            }
        }

        private Common.UserInterfaces.Controls.CheckBoxC _chkType4;

        internal Common.UserInterfaces.Controls.CheckBoxC chkType4
        {
            get
            {
                return _chkType4;
            }

            set
            {
                if (_chkType4 is object)
                {
                    _chkType4.CheckedChanged -= chkType4_CheckedChanged;
                }

                _chkType4 = value;
                if (_chkType4 is object)
                {
                    _chkType4.CheckedChanged += chkType4_CheckedChanged;
                }
            }
        }

        private Common.UserInterfaces.Controls.CheckBoxC _chkType5;

        internal Common.UserInterfaces.Controls.CheckBoxC chkType5
        {
            get
            {
                return _chkType5;
            }

            set
            {
                if (_chkType5 is object)
                {
                    _chkType5.CheckedChanged -= chkType5_CheckedChanged;
                }

                _chkType5 = value;
                if (_chkType5 is object)
                {
                    _chkType5.CheckedChanged += chkType5_CheckedChanged;
                }
            }
        }

        private Common.UserInterfaces.Controls.CheckBoxC _chkType6;

        internal Common.UserInterfaces.Controls.CheckBoxC chkType6
        {
            get
            {
                return _chkType6;
            }

            set
            {
                if (_chkType6 is object)
                {
                    _chkType6.CheckedChanged -= chkType6_CheckedChanged;
                }

                _chkType6 = value;
                if (_chkType6 is object)
                {
                    _chkType6.CheckedChanged += chkType6_CheckedChanged;
                }
            }
        }

        private Common.UserInterfaces.Controls.CheckBoxC _chkType7;

        internal Common.UserInterfaces.Controls.CheckBoxC chkType7
        {
            get
            {
                return _chkType7;
            }

            set
            {
                if (_chkType7 is object)
                {
                    _chkType7.CheckedChanged -= chkType7_CheckedChanged;
                }

                _chkType7 = value;
                if (_chkType7 is object)
                {
                    _chkType7.CheckedChanged += chkType7_CheckedChanged;
                }
            }
        }

        private Common.UserInterfaces.Controls.CheckBoxC _chkType8;

        internal Common.UserInterfaces.Controls.CheckBoxC chkType8
        {
            get
            {
                return _chkType8;
            }

            set
            {
                if (_chkType8 is object)
                {
                    _chkType8.CheckedChanged -= chkType8_CheckedChanged;
                }

                _chkType8 = value;
                if (_chkType8 is object)
                {
                    _chkType8.CheckedChanged += chkType8_CheckedChanged;
                }
            }
        }

        /// <summary>
        /// The boxes are added in reverse, so Controls[0] is chkType8 and the last index is chkAll;
        /// the backward loops in FilterSizeChanged therefore place All first, then chkType1 to
        /// chkType8. The fixed 48-pixel steps here hold only until FilterSizeChanged repositions
        /// the tagged boxes.
        /// </summary>
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            chkAll = new Common.UserInterfaces.Controls.CheckBoxC();
            chkType1 = new Common.UserInterfaces.Controls.CheckBoxC();
            chkType2 = new Common.UserInterfaces.Controls.CheckBoxC();
            chkType3 = new Common.UserInterfaces.Controls.CheckBoxC();
            chkType4 = new Common.UserInterfaces.Controls.CheckBoxC();
            chkType5 = new Common.UserInterfaces.Controls.CheckBoxC();
            chkType6 = new Common.UserInterfaces.Controls.CheckBoxC();
            chkType7 = new Common.UserInterfaces.Controls.CheckBoxC();
            chkType8 = new Common.UserInterfaces.Controls.CheckBoxC();
            SuspendLayout();
            // 
            // chkAll
            // 
            chkAll.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, Conversions.ToByte(238));
            chkAll.Location = new System.Drawing.Point(4, 3);
            chkAll.Name = "chkAll";
            chkAll.Size = new System.Drawing.Size(44, 12);
            chkAll.TabIndex = 0;
            chkAll.Text = "All";
            // 
            // chkType1
            // 
            chkType1.Location = new System.Drawing.Point(52, 3);
            chkType1.Name = "chkType1";
            chkType1.Size = new System.Drawing.Size(44, 12);
            chkType1.TabIndex = 1;
            chkType1.Text = "";
            // 
            // chkType2
            // 
            chkType2.Location = new System.Drawing.Point(100, 3);
            chkType2.Name = "chkType2";
            chkType2.Size = new System.Drawing.Size(44, 12);
            chkType2.TabIndex = 2;
            chkType2.Text = "";
            // 
            // chkType3
            // 
            chkType3.Location = new System.Drawing.Point(148, 3);
            chkType3.Name = "chkType3";
            chkType3.Size = new System.Drawing.Size(44, 12);
            chkType3.TabIndex = 3;
            chkType3.Text = "";
            // 
            // chkType4
            // 
            chkType4.Location = new System.Drawing.Point(196, 3);
            chkType4.Name = "chkType4";
            chkType4.Size = new System.Drawing.Size(44, 12);
            chkType4.TabIndex = 4;
            chkType4.Text = "";
            // 
            // chkType5
            // 
            chkType5.Location = new System.Drawing.Point(244, 3);
            chkType5.Name = "chkType5";
            chkType5.Size = new System.Drawing.Size(44, 12);
            chkType5.TabIndex = 5;
            chkType5.Text = "";
            // 
            // chkType6
            // 
            chkType6.Location = new System.Drawing.Point(292, 3);
            chkType6.Name = "chkType6";
            chkType6.Size = new System.Drawing.Size(44, 12);
            chkType6.TabIndex = 6;
            chkType6.Text = "";
            // 
            // chkType7
            // 
            chkType7.Location = new System.Drawing.Point(340, 3);
            chkType7.Name = "chkType7";
            chkType7.Size = new System.Drawing.Size(44, 12);
            chkType7.TabIndex = 7;
            chkType7.Text = "";
            // 
            // chkType8
            // 
            chkType8.Location = new System.Drawing.Point(388, 3);
            chkType8.Name = "chkType8";
            chkType8.Size = new System.Drawing.Size(44, 12);
            chkType8.TabIndex = 8;
            chkType8.Text = "";
            // 
            // ctrCADFilter
            // 
            Controls.AddRange(new System.Windows.Forms.Control[] { chkType8, chkType7, chkType6, chkType5, chkType4, chkType3, chkType2, chkType1, chkAll });
            Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, Conversions.ToByte(0));
            Name = "ctrCADFilter";
            Size = new System.Drawing.Size(436, 21);
            ResumeLayout(false);
        }

        private OrientationStyle eOrientation = OrientationStyle.Horizontal;

        /// <summary>
        /// Setting a value immediately re-lays out the boxes along the new axis.
        /// </summary>
        public System.Windows.Forms.Orientation Orientation
        {
            get
            {
                return (System.Windows.Forms.Orientation)eOrientation;
            }

            set
            {
                eOrientation = (OrientationStyle)value;
                FilterSizeChanged();
            }
        }

        /// <summary>
        /// One All box plus the eight type boxes.
        /// </summary>
        private const short ChkMaxCounts = 9;
        private int ChkCounts  = ChkMaxCounts;

        /// <summary>
        /// Values from 1 to 9 are stored and trigger a layout; anything else only beeps and keeps
        /// the old count. SetByCAD later overwrites this count.
        /// </summary>
        public int DesignChkCounts
        {
            get
            {
                return ChkCounts;
            }

            set
            {
                if (value > 0 & value <= ChkMaxCounts)
                {
                    ChkCounts = value;
                    FilterSizeChanged();
                }
                else
                    Interaction.Beep();
            }
        }

        /// <summary>
        /// Affects only the All box; the type boxes' Enabled state is driven by
        /// chkAll_CheckedChanged.
        /// </summary>
        public bool EnableAll
        {
            set
            {
                chkAll.Enabled = value;
            }
        }

        public bool IsForAll
        {
            get
            {
                return chkAll.Checked;
            }
        }


        /// <summary>
        /// The argument is the Text of the box that changed, so it is "All" for the master box and
        /// an extension for a type box.
        /// </summary>
        public delegate void FilterChangedEventHandler(string ChkType);
        public event FilterChangedEventHandler FilterChanged;

        /// <summary>
        /// Builds the selection as a Collection in which each uppercased extension is both item and
        /// key. For example, with chkType1 "dwg" and chkType2 "dxf" both checked the result holds
        /// "DWG" and "DXF".
        /// </summary>
        public Collection GetFilter()
        {
            Collection atmpCol = null;
            int I = 0;
            Common.UserInterfaces.Controls.CheckBoxC mChk = null;
            atmpCol = new Collection();
            for (I = 0; I <= Controls.Count - 1; I++)
            {
                if (Controls[I] is Common.UserInterfaces.Controls.CheckBoxC)
                {
                    mChk = (Common.UserInterfaces.Controls.CheckBoxC)Controls[I];
                    // A non-zero InStr means the name contains CHKTYPE, which excludes chkAll
                    // itself.
                    if (Strings.InStr(mChk.Name.ToUpper(), "CHKTYPE", CompareMethod.Binary) != 0)
                    {
                        // With All checked, every type box counts whatever its own state is; blank
                        // texts are always skipped. The key repeats the text, so two boxes with
                        // the same text would make Collection.Add throw.
                        if ((mChk.Checked || chkAll.Checked) && !string.IsNullOrWhiteSpace(mChk.Text))
                            atmpCol.Add(mChk.Text.ToUpper(), mChk.Text.ToUpper(), null, null);
                    }
                }
            }

            return atmpCol;
        }

        /// <summary>
        /// Must run before the boxes are usable, because it supplies their texts and the "Y" tags
        /// that FilterSizeChanged needs.
        /// </summary>
        public void SetByCAD(CAD_Doc_Type[] defTypes = null)
        {
            string[] arr = CADMan.strExtensions;
            int I = 0;
            int J = 0;
            // One slot per extension plus one for All; for example, 3 extensions give ChkCounts 4.
            ChkCounts = arr.Length + 1;
            // Tags the All box so that the layout includes it.
            chkAll.Tag = "Y";
            string[] typeSet = null;
            // Defaults are applied only when All is unchecked, so a restored or user-chosen All
            // state is kept.
            if (!chkAll.Checked)
            {
                // Setting Checked here raises chkAll_CheckedChanged, which checks and disables
                // every type box and raises a single FilterChanged. This happens before the texts
                // are assigned below.
                if (defTypes == null || defTypes.Contains( CAD_Doc_Type.Autocad))
                    chkAll.Checked = true;
                else
                    typeSet = defTypes.Select(tp => CADMan.GetFileExtension(tp)).ToArray();
            }

            for (I = 1; I <= ChkMaxCounts - 1; I++)
            {
                for (J = 0; J <= Controls.Count - 1; J++)
                {
                    if (Controls[J] is Common.UserInterfaces.Controls.CheckBoxC s && s.Name.ToUpper() == "CHKTYPE" + Convert.ToString(I))
                    {
                        // With ChkCounts 4, boxes 1 to 3 receive arr[0] to arr[2] and stay
                        // visible, while boxes 4 to 8 are hidden and tagged "N".
                        if (I < ChkCounts)
                        {
                            Controls[J].Text = arr[I - 1];
                            if (typeSet != null)
                            {
                                // Only adds checks: each newly checked box raises its own
                                // FilterChanged, and boxes that were already checked stay checked.
                                if ( typeSet.Contains( arr[I - 1]))
                                    s.Checked = true;
                            }
                        }

                        Controls[J].Visible = I < ChkCounts;
                        // "N" keeps hidden boxes out of the layout pass.
                        Controls[J].Tag = I < ChkCounts ? "Y" : "N";
                        break;
                    }
                }
            }

            FilterSizeChanged();
        }

        /// <summary>
        /// Uses Branding.AppName as the project name with no prefix.
        /// </summary>
        public void SaveSet() { SaveSet(Branding.AppName);  }
        /// <summary>
        /// Persists the All box and all eight type boxes, including hidden ones, through FormSet.
        /// </summary>
        public void SaveSet(string projName, string prefix = "")
        {
            FormSet.SaveSet(chkAll, projName, prefix);
            FormSet.SaveSet(chkType1, projName, prefix);
            FormSet.SaveSet(chkType2, projName, prefix);
            FormSet.SaveSet(chkType3, projName, prefix);
            FormSet.SaveSet(chkType4, projName, prefix);
            FormSet.SaveSet(chkType5, projName, prefix);
            FormSet.SaveSet(chkType6, projName, prefix);
            FormSet.SaveSet(chkType7, projName, prefix);
            FormSet.SaveSet(chkType8, projName, prefix);
        }

        /// <summary>
        /// If a stored All setting exists and is unchecked, that choice stands and the individually
        /// restored type boxes are kept.
        /// </summary>
        public void GetSet() 
        {
            GetSet(Branding.AppName);
            if (!chkAll.Checked) //no setting found, use default to be checked
              if ( !FormSet.SetExist(chkAll, Branding.AppName))
                    chkAll.Checked = true;
        }
        /// <summary>
        /// chkAll is restored last, so if restoring it changes its Checked state, its handler's
        /// pass over the type boxes comes after their own restores.
        /// </summary>
        public void GetSet(string projName)
        {
            FormSet.GetSet(chkType1, projName);
            FormSet.GetSet(chkType2, projName);
            FormSet.GetSet(chkType3, projName);
            FormSet.GetSet(chkType4, projName);
            FormSet.GetSet(chkType5, projName);
            FormSet.GetSet(chkType6, projName);
            FormSet.GetSet(chkType7, projName);
            FormSet.GetSet(chkType8, projName);
            FormSet.GetSet(chkAll, projName);
        }

       
        private void CADFilter_SizeChanged(object sender, EventArgs e)
        {
            FilterSizeChanged();
        }

        /// <summary>
        /// Lays out each tagged box in its slot with 4-pixel horizontal and 2-pixel vertical
        /// margins. For example, with Width 436 and ChkCounts 9 the slot is round(48.4) = 48, so
        /// boxes start at 4, 52, 100 and so on, each 40 wide and Height - 4 tall.
        /// </summary>
        private void FilterSizeChanged()
        {
            int I = 0;
            int J = 0;
            int K = 0;
            int iCnt = 0;
            iCnt = 0;
            if (eOrientation == OrientationStyle.Horizontal)
            {
                J = (int)Math.Round((double)Width / (double)ChkCounts);
                for (I = Controls.Count - 1; I >= 0; I += -1)
                {
                    // A null Tag converts to "", so boxes that SetByCAD has not tagged are left
                    // where they are.
                    if (Controls[I] is Common.UserInterfaces.Controls.CheckBoxC & Convert.ToString(Controls[I].Tag) == "Y")
                    {
                        Controls[I].Left = J * iCnt + 4;
                        Controls[I].Top = 2;
                        Controls[I].Width = J - 8;
                        Controls[I].Height = Height - 4;
                        iCnt = iCnt + 1;
                    }
                }
            }
            else
            {
                // Vertical slots work the same way: with Height 180 and ChkCounts 9, K = 20, so
                // the tops are 2, 22, 42 and so on, each box is 16 tall and Width - 8 wide.
                K = Convert.ToInt32(Math.Round((double)Height / (double)ChkCounts));
                for (I = Controls.Count - 1; I >= 0; I += -1)
                {
                    if (Controls[I] is Common.UserInterfaces.Controls.CheckBoxC & Convert.ToString(Controls[I].Tag) == "Y")
                    {
                        Controls[I].Top = K * iCnt + 2;
                        Controls[I].Left = 4;
                        Controls[I].Height = K - 4;
                        Controls[I].Width = Width - 8;
                        iCnt = iCnt + 1;
                    }
                }
            }
        }
        /// <summary>
        /// True only while chkAll_CheckedChanged is rewriting the type boxes, so their handlers
        /// stay silent during that pass.
        /// </summary>
        private bool bAllIsChanged;
        /// <summary>
        /// Copies All's state onto every type box, hidden ones included, then raises one
        /// FilterChanged carrying "All". Unchecking All therefore also unchecks and re-enables
        /// every type box.
        /// </summary>
        private void chkAll_CheckedChanged(object sender, EventArgs e)
        {
            int I = 0;
            bAllIsChanged = true;

            for (I = 0; I <= Controls.Count - 1; I++)
            {
                if (Controls[I] is Common.UserInterfaces.Controls.CheckBoxC && Strings.InStr(Controls[I].Name.ToUpper(), "CHKTYPE", CompareMethod.Binary) != 0)
                {
                    Common.UserInterfaces.Controls.CheckBoxC chkC1 = (Common.UserInterfaces.Controls.CheckBoxC)Controls[I];
                    // Type boxes are locked while All is checked, since GetFilter treats them all
                    // as selected anyway.
                    chkC1.Enabled = !chkAll.Checked;
                    chkC1.Checked = chkAll.Checked;
                }
            }

            bAllIsChanged = false;
            FilterChanged?.Invoke(chkAll.Text);
        }

        /// <summary>
        /// Re-runs the layout before normal validation proceeds.
        /// </summary>
        protected override void OnValidating(System.ComponentModel.CancelEventArgs e)
        {
            FilterSizeChanged();
            base.OnValidating(e);
        }

        /// <summary>
        /// Each type handler forwards its own box's text, unless the change came from the All box.
        /// </summary>
        private void chkType1_CheckedChanged(object sender, EventArgs e)
        {
            if (!bAllIsChanged)
                FilterChanged?.Invoke(chkType1.Text);
        }

        private void chkType2_CheckedChanged(object sender, EventArgs e)
        {
            if (!bAllIsChanged)
                FilterChanged?.Invoke(chkType2.Text);
        }

        private void chkType3_CheckedChanged(object sender, EventArgs e)
        {
            if (!bAllIsChanged)
                FilterChanged?.Invoke(chkType3.Text);
        }

        private void chkType4_CheckedChanged(object sender, EventArgs e)
        {
            if (!bAllIsChanged)
                FilterChanged?.Invoke(chkType4.Text);
        }

        private void chkType5_CheckedChanged(object sender, EventArgs e)
        {
            if (!bAllIsChanged)
                FilterChanged?.Invoke(chkType5.Text);
        }

        private void chkType6_CheckedChanged(object sender, EventArgs e)
        {
            if (!bAllIsChanged)
                FilterChanged?.Invoke(chkType6.Text);
        }

        private void chkType7_CheckedChanged(object sender, EventArgs e)
        {
            if (!bAllIsChanged)
                FilterChanged?.Invoke(chkType7.Text);
        }

        private void chkType8_CheckedChanged(object sender, EventArgs e)
        {
            if (!bAllIsChanged)
                FilterChanged?.Invoke(chkType8.Text);
        }
    }
}
