/*
 * Lays out two visibility-managed child controls with a draggable splitter between them. The first
 * such child added fills the remaining space, the second is docked to one edge, and the splitter
 * takes the docked child's edge. The docked child's share of the container along the dock axis is
 * kept as a ratio, which is recomputed when the splitter moves and reapplied on each resize within
 * both children's minimum sizes. When one child is hidden the splitter is hidden and the other
 * child fills; when both are hidden the container hides itself. Dock side, ratio and optionally
 * visibility are saved and restored per project name, and ISupportInitialize holds back layout
 * until EndInit.
 */
using System;
using System.Windows.Forms;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using AlleVia.Common.UserInterfaces.Controls;



namespace AlleVia.SMAP.Controls
{
    /// <summary>
    /// Children are kept in a fixed order: index 0 is the filled child, index 1 the splitter added
    /// right after it, and index 2 the docked child. Other control types are removed as soon as
    /// they are added.
    /// </summary>
    public class SplitContainer : Visibility.ContainerControl, ISupportInitialize
    {
        private System.ComponentModel.IContainer components = null;
        /// <summary>
        /// Its Dock keeps the docked child's real side even while that child is set to Fill, so the
        /// side can be restored when both children are visible again.
        /// </summary>
        public SplitterC spDock;
        /// <summary>
        /// When true, SaveSetting and LoadSetting also write and read the visibility of both
        /// children.
        /// </summary>
        protected bool presVis = false;
        protected const string EXT_DOCK = ".dock";
        protected const string EXT_FILL = ".fill";
        protected const string EXT_RATIO = ".ratio";
        protected const string EXT_VISIBLE = ".visible";
        /// <summary>
        /// Set during ManageVisibility so that the dock changes it makes on the docked child
        /// neither rerun SetDock nor get intercepted in ControlDocked_DockChanging.
        /// </summary>
        protected bool refreshing = false;
        /// <summary>
        /// Last visibility of each child, updated after every child visibility change and written
        /// by SaveSetting.
        /// </summary>
        protected bool lastDockVis = true;
        protected bool lastFillVis = true;
        /// <summary>
        /// True between BeginInit and EndInit; it suppresses the dock interception and the
        /// size-change call in SetDock while designer code sets properties.
        /// </summary>
        private bool isInit = false;
        /// <summary>
        /// Container size along the dock axis, captured in EndInit.
        /// </summary>
        protected int oldSize;
        /// <summary>
        /// Splitter thickness along the dock axis, captured in EndInit and subtracted from the
        /// space left for the filled child in SetSize.
        /// </summary>
        protected int spDockSize;
        public SplitContainer()
        {
            InitializeComponent();
            // The splitter is not added here; OnControlAdded inserts it right after the first
            // child so it lands at index 1.
            spDock = CreateSplitter();
            // Dragging the splitter recomputes the ratio, so later resizes keep the proportion the
            // user chose.
            this.spDock.SplitterMoved += new SplitterEventHandler(spDock_SplitterMoved);
        }
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            this.Name = "SplitContainer";
            this.Size = new System.Drawing.Size(224, 244);
        }
        /// <summary>
        /// The third child, i.e. the second visibility-managed control added; null until it exists.
        /// </summary>
        public I_VisibilityManageable ControlDocked
        {
            get 
            { 
                // The define is reversed of declaration (I don't know why!)
                if (Controls.Count > 2)
                    return (I_VisibilityManageable)Controls[2];
                else
                    return null;
            }
        }
        /// <summary>
        /// The first child added; null when the container is empty.
        /// </summary>
        public I_VisibilityManageable ControlFilled
        {
            get 
            { 
                // The define is reversed of declaration (I don't know why!)
                if (Controls.Count > 0)
                    return (I_VisibilityManageable)Controls[0];
                else
                    return null;
            }
        }
        /// <summary>
        /// Minimum size of the docked side as SetDock last configured it on the splitter.
        /// </summary>
        public int GetMinDockSize()
        {
            return spDock.MinSize;
        }

        /// <summary>
        /// SetSize always leaves at least this much room for the filled child after the docked
        /// child and the splitter.
        /// </summary>
        public int MinFillSize
        {
            get {
                return spDock.MinExtra;
            }
        }

        [System.ComponentModel.DefaultValue(false)]
        public bool PreserveVisibility
        {
            get
            {
                return presVis;
            }
            set
            {
                presVis = value;
            }
        }

        /// <summary>
        /// Save dock state and controls visibility
        /// </summary>
        /// <param name="projName"></param>
        public void SaveSetting(string projName)
        {
            // Nothing is saved until a docked child exists. Keys are the control Name plus a
            // suffix, so each container on a form keeps its own entries, and the ratio is written
            // in invariant culture so LoadSetting reads it back under any locale.
            if (ControlDocked == null)
                return;

            AlleVia.SMAP.Base.FormSet.SaveIt(projName, Name + EXT_DOCK, Convert.ToString(spDock.Dock));
            AlleVia.SMAP.Base.FormSet.SaveIt(projName, Name + EXT_RATIO, ratio.ToString(System.Globalization.CultureInfo.InvariantCulture));
            // Convert.ToString writes "True" or "False", which LoadSetting reads back with
            // Convert.ToBoolean.
            if (presVis)
            {
                AlleVia.SMAP.Base.FormSet.SaveIt(projName, Name + EXT_DOCK + EXT_VISIBLE, Convert.ToString(lastDockVis));
                AlleVia.SMAP.Base.FormSet.SaveIt(projName, Name + EXT_FILL + EXT_VISIBLE, Convert.ToString(lastFillVis));
            }

        }

        /// <summary>
        /// Load dock state and controls visibility
        /// </summary>
        /// <param name="projName"></param>
        public void LoadSetting(string projName, bool defDockVis = true, bool defFillVis = true)
        {
            if (ControlDocked == null)
                return;

            // The dock side is restored first because SetSize measures along the docked child's
            // dock axis. Each GetIt2 call also receives the current value as its third argument.
            ControlDocked.Dock = (DockStyle) Enum.Parse(typeof(DockStyle), 
                AlleVia.SMAP.Base.FormSet.GetIt2(projName, Name + EXT_DOCK, ControlDocked.Dock.ToString()));

            // A stored ratio that fails to parse or lies outside 0..1 is ignored and the current
            // ratio is kept; for example "0.35" is taken, while "1.5" leaves the ratio unchanged.
            try
            {

                double temp = double.Parse(AlleVia.SMAP.Base.FormSet.GetIt2(projName,
                    Name + EXT_RATIO,
                    ratio.ToString(System.Globalization.CultureInfo.InvariantCulture)),
                    System.Globalization.CultureInfo.InvariantCulture);
                if (temp >= 0 & temp <= 1)
                    ratio = temp;
            }
            catch (Exception)
            {
            }
            // Reapplies the restored or kept ratio to the current container size.
            SetSize();

            if (presVis)
            {
                // Visibility is read only when PreserveVisibility is on, and the caller's
                // defDockVis and defFillVis are passed to GetIt2 together with the keys.
                ControlDocked.Visible = Convert.ToBoolean(AlleVia.SMAP.Base.FormSet.GetIt2(projName, Name + EXT_DOCK + EXT_VISIBLE, Convert.ToString(defDockVis)));
                ControlFilled.Visible= Convert.ToBoolean(AlleVia.SMAP.Base.FormSet.GetIt2(projName, Name + EXT_FILL + EXT_VISIBLE, Convert.ToString(defFillVis)));
            }
        }

        /// <summary>
        /// Moves the VisibleChanging and VisibleChanged subscriptions from the control held in ctr
        /// to value, then stores value through the reference; either one may be null.
        /// </summary>
        protected void SetControl(ref I_VisibilityManageable ctr, I_VisibilityManageable value)
        {
            if (ctr != null)
            {
                ctr.VisibleChanging -= new EventHandler(ctr_VisibleChanging);
                ctr.VisibleChanged -= new EventHandler(ctr_VisibleChanged);
            }

            if (value != null)
            {
                value.VisibleChanging += new EventHandler(ctr_VisibleChanging);
                value.VisibleChanged += new EventHandler(ctr_VisibleChanged);
            }
            ctr = value;
        }
        /// <summary>
        /// Set dock property of splitter base on dock property of ControlDocked
        /// </summary>
        protected void SetDock()
        {
            // Skipped during ManageVisibility, which may set the docked child to Fill on purpose.
            if (this.ControlDocked == null | refreshing) return;
            // A child docked None or Fill cannot sit beside a splitter, so it is forced to Left.
            // The splitter then takes the same side and sits between the docked child and the
            // filled area.
            if (ControlDocked.Dock == DockStyle.None | ControlDocked.Dock == DockStyle.Fill)
            {
                ControlDocked.Dock = DockStyle.Left;
                
            }
            spDock.Dock = ControlDocked.Dock;
            // Minimum sizes are read along the splitter's new axis: widths for Left and Right,
            // heights for Top and Bottom.
            spDock.MinSize = GetMinDockSize(ControlDocked);
            spDock.MinExtra = GetMinDockSize(ControlFilled);
            // Raising a size change reapplies the ratio for the new side. It is skipped during
            // initialization, where EndInit derives the ratio from the designer sizes instead.
            if (!isInit) OnSizeChanged(new EventArgs());
        } 

        /// <summary>
        /// Set dock of filled control and dock of splitter
        /// </summary>
        protected void SetFill()
        {
            if (this.ControlFilled == null) return;
            // The filled child takes whatever space the docked child and splitter leave.
            ControlFilled.Dock = DockStyle.Fill;

        }

        protected bool IsDockVisible()
        {
            return this.ControlDocked != null && this.ControlDocked.Visible;
        }
        protected bool IsFillVisible()
        {
            return this.ControlFilled != null && this.ControlFilled.Visible;
        }

        /// <summary>
        /// There are four cases. With both children visible, the docked child goes back to the side
        /// remembered on the splitter and the splitter is shown. With only the docked child
        /// visible, the splitter is hidden and the docked child fills. With only the filled child
        /// visible, the splitter is hidden. With neither visible, the whole container is hidden.
        /// </summary>
        public override void ManageVisibility()
        {
            // Suspending layout means the dock and visibility changes are laid out once, at
            // ResumeLayout.
            this.SuspendLayout();
            refreshing = true; // không resize khi attach các vis control fill, dock.
            if (this.IsDockVisible())
            {
                if (this.IsFillVisible())
                {
                    // spDock.Dock still holds the side here, because ControlDocked_DockChanging
                    // stores requested sides on the splitter while the docked child fills.
                    this.ControlDocked.Dock = spDock.Dock;
                    spDock.Visible = true;
                }
                else
                {
                    spDock.Visible = false;
                    this.ControlDocked.Dock = DockStyle.Fill;
                }
            }
            else
                if (this.IsFillVisible())
                {
                    spDock.Visible = false;
                }
                else
                {
                    this.Visible = false;
                }
            refreshing = false;
            this.ResumeLayout();
        }
        
        #region Event

        protected void ctr_VisibleChanging(object sender, EventArgs e)
        {
            // While the container is hidden, it takes the opposite of the sender's current
            // Visible: a child still reporting false makes the container visible, and one
            // reporting true leaves it hidden.
            if (Visible == false)
                Visible = !((I_VisibilityManageable)sender).Visible;
        }

        protected void ctr_VisibleChanged(object sender, EventArgs e)
        {
            // Visibility is rearranged first, then the ratio is reapplied, then the states that
            // SaveSetting writes are recorded.
            ManageVisibility();
            SetSize();
            lastDockVis = ControlDocked.Visible;
            lastFillVis = ControlFilled.Visible;
        }

        private void ControlDocked_DockChanging(object sender, DockEventArgs e)
        {
            // Only changes made outside ManageVisibility and initialization are intercepted.
            if (refreshing == false & isInit == false)
            {
                //First: change DockStyle.Fill to LeftRightTopBot than System cann't move the Divider bar. 
                if ((ControlDocked.Dock == DockStyle.Fill) & (e.Dock != DockStyle.Fill) & (e.Dock != DockStyle.None))
                {
                    // While the docked child fills, a request for a real side is stored on the
                    // splitter along with the matching minimum sizes. The change on the child is
                    // cancelled so it keeps filling, and ManageVisibility applies the side once
                    // both children are visible.
                    spDock.Dock = e.Dock;
                    spDock.MinSize = GetMinDockSize(ControlDocked);
                    spDock.MinExtra = GetMinDockSize(ControlFilled);
                    e.Cancel = true;
                    return;
                }
          
            }
          
   
        }

        protected void ControlDocked_DockChanged(object sender, EventArgs e)
        {
            SetDock();
        }

        protected void ControlFilled_DockChanged(object sender, EventArgs e)
        {
            SetFill();
        }

        #endregion

        /// <summary>
        /// Subclasses can override this to supply a different splitter. The thickness of 4 set here
        /// is replaced by a scaled value in SetSize.
        /// </summary>
        protected virtual SplitterC CreateSplitter()
        {
            return new SplitterC() { Width = 4 };
        }

        #region ISupportInitialize interface
        public void BeginInit()
        {
            isInit = true;
        }
        
        public void EndInit()
        {
 
            isInit = false;
            // Order matters: SetDock fixes the dock axis that SetRatio, setOldSize and GetDockSize
            // then measure along, and the ratio is taken from the designer sizes.
            SetDock();
            SetFill();

            SetRatio();
            setOldSize();
            if (ControlDocked != null)
                spDockSize = GetDockSize(spDock);
        }
        #endregion
        /// <summary>
        /// The docked child's share of the container along the dock axis. It stays 0 until EndInit
        /// or a splitter move sets it, and SetSize does nothing while it is 0.
        /// </summary>
        protected double ratio { get; set; }

        protected void SetRatio()
        {
            if (ControlDocked == null)
                return;
            // For example, a docked width of 150 in a container 500 wide gives 0.3; the cast
            // avoids integer division.
            ratio = (double)GetDockSize((Control)ControlDocked) / GetDockSize(this);
        }

        protected void setOldSize()
        {
            if (ControlDocked == null)
                return;
            oldSize = GetDockSize(this);
        }
        /// <summary>
        /// Call everytime when resize
        /// </summary>
        protected void SetSize()
        {
            // Splitter always fixed size 4 (ignore DpiY).
            if (spDock != null)
                spDock.Width = (int)Math.Round(4 * Base.Utils.GetScreenRatioX2());


            if (this.ControlDocked != null)
            {
                
                // Skipped while the container is hidden, before a ratio exists, or while the
                // owning form is minimized, so the ratio is not applied to a collapsed size.
                if (Visible & ratio > 0 
                    & (myForm == null || myForm.WindowState != FormWindowState.Minimized))   
                {
                    int thisSize = GetDockSize(this);
                    int dockSize = Convert.ToInt32(ratio * thisSize);
                    // The filled minimum takes precedence over the docked minimum. Take splitter
                    // 4, MinFillSize 200, docked minimum 100 and ratio 0.3. At width 500 the
                    // docked child gets 150. At width 300, 90 is raised to 100. At width 250, 75
                    // would leave the filled child 171, so the docked child is cut to 250-200-4 =
                    // 46, below its own minimum.
                    if (thisSize - dockSize - spDockSize < MinFillSize)
                        SetDockSize((Control)ControlDocked, thisSize - MinFillSize - spDockSize);
                    else
                        if (dockSize < GetMinDockSize())
                            SetDockSize((Control)ControlDocked, GetMinDockSize());
                        else
                            SetDockSize((Control)ControlDocked, dockSize);
                }

            }
        }

        protected override void OnSizeChanged(EventArgs e)
        {

            // The ratio is reapplied before base raises SizeChanged, so handlers see the final
            // child sizes.
            SetSize();
            base.OnSizeChanged(e);
        }

        protected override void OnVisibleChanged(EventArgs e)
        {
            base.OnVisibleChanged(e);
            SetSize();
        }

        /// <summary>
        /// Measures along the docked child's axis: Width for Left and Right, Height for Top and
        /// Bottom, and -1 when the docked child is Fill or None.
        /// </summary>
        protected int GetDockSize(Control ctr)
        {
            if (ctr == null) return -1;
            switch (ControlDocked.Dock)
            {
                case DockStyle.Left:
                case DockStyle.Right:
                    return ctr.Width;
                case DockStyle.Top:
                case DockStyle.Bottom:
                    return ctr.Height;
                default:
                    return -1;
            }
        }

        /// <summary>
        /// The counterpart of GetDockSize; it leaves the control untouched when the docked child is
        /// Fill or None.
        /// </summary>
        protected void SetDockSize(Control ctr, int value)
        {
            if (ctr == null) return;
            switch (ControlDocked.Dock)
            {
                case DockStyle.Left:
                case DockStyle.Right:
                    ctr.Width = value;
                    break;
                case DockStyle.Top:
                case DockStyle.Bottom:
                    ctr.Height = value;
                    break;
            }
        }


        /// <summary>
        /// Uses the splitter's dock rather than the docked child's, so it still answers while the
        /// docked child is set to Fill.
        /// </summary>
        protected int GetMinDockSize(I_VisibilityManageable visMan)
        {
            if (visMan == null) return -1;
            switch (spDock.Dock)
            {
                case DockStyle.Left:
                case DockStyle.Right:
                    return visMan.MinSize.Width;
                case DockStyle.Top:
                case DockStyle.Bottom:
                    return visMan.MinSize.Height;
                default:
                    return -1;
            }
        }

        private void spDock_SplitterMoved(object sender, SplitterEventArgs e)
        {
            SetRatio();
        }

        protected Form myForm;

        protected override void OnControlAdded(ControlEventArgs e)
        {
            base.OnControlAdded(e);
            // The splitter's own add, made from the first-child branch below, returns here.
            if (e.Control == spDock) return;
            try
            {
                I_VisibilityManageable visMan = e.Control as I_VisibilityManageable; 
                // The child count after the add decides the role. A count of 1 means the first
                // child: it becomes the filled one, gets the fill dock handler, and the splitter
                // is appended at index 1. A count of 3 means the docked child, which also gets the
                // dock interception handlers. Controls without the interface, or any failure while
                // hooking, cause the control to be removed again.
                if (visMan != null)
                    switch (Controls.Count)
                    {
                        case 1: // base container control have 1 children: content panel
                            visMan.VisibleChanging += new EventHandler(ctr_VisibleChanging);
                            visMan.VisibleChanged += new EventHandler(ctr_VisibleChanged);
                            visMan.DockChanged +=new EventHandler(ControlFilled_DockChanged);
                            Controls.Add(spDock);
                            break;
                        case 3: // docked, filled and splitter: 3 children
                            visMan.VisibleChanging += new EventHandler(ctr_VisibleChanging);
                            visMan.VisibleChanged += new EventHandler(ctr_VisibleChanged);
                            visMan.DockChanging += new DockChangingEventHandler(ControlDocked_DockChanging);
                            visMan.DockChanged += new EventHandler(ControlDocked_DockChanged);
                            break;  
                        default: break;
                    }
                else
                    Controls.Remove(e.Control);
            }
            catch (Exception)
            {
                Controls.Remove(e.Control);
            }
        }

        protected override void OnControlRemoved(ControlEventArgs e)
        {
            base.OnControlRemoved(e);
            if (e.Control == spDock) return;
            try
            {
                I_VisibilityManageable visMan = e.Control as I_VisibilityManageable;
                // The child count after the removal decides which handler set to drop. A count of
                // 2 means the docked child left, so the splitter is removed as well; a count of 1
                // drops the filled-child handlers. Errors are ignored.
                if (visMan != null)
                    switch (Controls.Count)
                    {
                        case 1: // base container control have 1 children: content panel
                            visMan.VisibleChanging -= new EventHandler(ctr_VisibleChanging);
                            visMan.VisibleChanged -= new EventHandler(ctr_VisibleChanged);
                            visMan.DockChanged -= new EventHandler(ControlFilled_DockChanged);
                            break;
                        case 2: // docked removed: filled and splitter remain, 2 children
                            visMan.VisibleChanging -= new EventHandler(ctr_VisibleChanging);
                            visMan.VisibleChanged -= new EventHandler(ctr_VisibleChanged);
                            visMan.DockChanging -= new DockChangingEventHandler(ControlDocked_DockChanging);
                            visMan.DockChanged -= new EventHandler(ControlDocked_DockChanged);
                            Controls.Remove(spDock);
                            break;

                       default :
                            break;
                    }
            }
            catch (Exception)
            {
            }
        }


        protected override void OnCreateControl()
        {
            // The form is cached so that SetSize can check for the minimized state.
            myForm = FindForm();
            base.OnCreateControl();
        }

    
        
    }
}
