/*
 * Wraps the Windows Forms list view and two tab controls to add behaviour reached through native
 * messages. ListView takes over WM_PAINT so that, after the native paint, it can outline the icons
 * of selected items. It also applies icon spacing, label editing and scrolling by sending
 * list-view messages through Utils.SendMessage, but only once the control has been created. Both
 * tab controls drop TCM_SETCURSEL while AllowPageSelection is false. When the selected page
 * changes, each one copies help from that page onto itself through the assigned HelpProvider.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Controls;

namespace AlleVia.SMAP.Controls.WinWrap {
    public class ListView : System.Windows.Forms.ListView {
        private const int LVM_FIRST = 0x1000;
        private const int LVM_EDITLABELA = (LVM_FIRST + 23);
        private const int LVM_EDITLABELW = (LVM_FIRST + 118);
        private const int LVM_SETICONSPACING = (LVM_FIRST + 53);
        private const int LVM_ENSUREVISIBLE = (LVM_FIRST + 19);
        private const int WM_PAINT = 15;
        /// <summary>
        /// isCreated gates the messages that need a created control. isPainting marks the nested
        /// base paint so that OnPaint does not loop.
        /// </summary>
        private bool isCreated, isPainting;
        protected Size mIconSpace = Size.Empty;
        protected bool mHideIconSelection = true;

        public Size IconSpace {
            get {
                return mIconSpace;
            }
            set {
                mIconSpace = value;
                // The new spacing takes effect at once only after creation. A value set earlier is
                // applied by OnCreateControl.
                SetIconSpace();
            }
        }
        [System.ComponentModel.DefaultValue(true)]
        public bool HideIconSelection {
            get {
                return mHideIconSelection;
            }
            set {
                bool isNoChange = value == mHideIconSelection;
                mHideIconSelection = value;
                // The list is repainted only on a real change.
                if (!isNoChange) this.Refresh();
            }
        }
        [System.ComponentModel.Browsable(false)]
        public ImageList ViewedImageList {
            get {
                // Other views return null, so DrawIconSelection draws nothing in them.
                switch (View) {
                    case View.LargeIcon: return LargeImageList;
                    case View.SmallIcon: return SmallImageList;
                    default: return null;
                }
            }
        }
        public void EnsureVisible(int index, bool isPartialOK) {
            // The index goes as wParam and the flag as lParam, 1 or 0, letting Windows accept an
            // item that is only partly visible.
            AlleVia.SMAP.Base.Utils.SendMessage(this.Handle, (short)LVM_ENSUREVISIBLE, Convert.ToInt16(index), Convert.ToInt32(isPartialOK), true);
        }

        protected override void OnCreateControl() {
            base.OnCreateControl();
            isCreated = true;
            // Applies any IconSpace set before the control existed.
            SetIconSpace();
        }
        protected override void OnPaint(PaintEventArgs e) {
            // On Mono the base handler paints through OnPaint again: that inner call runs the default paint.
            if (isPainting) { base.OnPaint(e); return; }
            // A synthetic WM_PAINT is handed to the base window procedure so that the native list
            // paints first. The selection outlines are then drawn on top.
            Message msg = new Message();
            msg.HWnd = this.Handle;
            msg.Msg = WM_PAINT;
            isPainting = true;
            base.WndProc(ref msg);
            isPainting = false;
            DrawIconSelections(e);
        }
        protected override void WndProc(ref System.Windows.Forms.Message m) {
            // Every WM_PAINT is rerouted through OnPaint with graphics for the whole client area.
            // The base handling then runs only through the nested call in OnPaint.
            if (m.Msg == WM_PAINT) {
                using (Graphics g = this.CreateGraphics()) {
                    OnPaint(new PaintEventArgs(g, this.ClientRectangle));
                }
                return;
            }
            base.WndProc(ref m);
        }
        /// <summary>
        /// Draw all selected icons
        /// </summary>
        /// <param name="e"></param>
        protected void DrawIconSelections(PaintEventArgs e) {
            if (HideIconSelection) return;
            foreach (int iItem in SelectedIndices) {
                Rectangle bounds = GetItemRect(iItem, ItemBoundsPortion.Icon);
                // Icons outside the repaint area are skipped. The new PaintEventArgs passes the
                // icon bounds as its clip rectangle.
                if (bounds.IntersectsWith(e.ClipRectangle)) {
                    DrawIconSelection(iItem, new PaintEventArgs(e.Graphics, bounds));
                }
            }
        }
        protected virtual void DrawIconSelection(int itemIndex, PaintEventArgs e) {
            if (ViewedImageList == null) return;
            Size imgSz = ViewedImageList.ImageSize;
            // Centers an image-sized box in the icon bounds. Bounds at (10,20) sized 48x48 with
            // 32x32 images give a box at (18,28) sized 31x31. The minus one keeps the outline
            // inside the image area.
            Rectangle rect = new Rectangle(e.ClipRectangle.X + (e.ClipRectangle.Width - imgSz.Width) / 2, e.ClipRectangle.Y + (e.ClipRectangle.Height - imgSz.Height) / 2,
                imgSz.Width - 1, imgSz.Height - 1);
            e.Graphics.DrawRectangle(SystemPens.Highlight, rect);
        }
        protected virtual void SetIconSpace() {
            if (!isCreated) return;
            // With no IconSpace set, -1 is sent so that the list chooses its own spacing.
            int canby = -1; // i.e., displayed in auto mode
            if (!mIconSpace.IsEmpty) {
                Size scaledIconSpace = AlleVia.SMAP.Base.Controls.Utils.ScaleSize(mIconSpace);
                // Height goes in the high word and width in the low word. A scaled space 75 wide
                // and 60 high sends 60*65536+75 = 3932235.
                canby = scaledIconSpace.Height * 65536 + scaledIconSpace.Width;
            }
            AlleVia.SMAP.Base.Utils.SendMessage(this.Handle, (short)LVM_SETICONSPACING, (short)0, canby, true);
        }

        /// <summary>
        /// The method won't throw any exception.
        /// </summary>
        public void EditLabel() {
            // Does nothing before creation or when no item is selected.
            if (!isCreated) return;
            if (SelectedIndices == null || SelectedIndices.Count == 0) return;
            this.Focus();
            // Only the first selected item's label is opened for editing, using the Unicode
            // edit-label message.
            AlleVia.SMAP.Base.Utils.SendMessage(this.Handle, (short)LVM_EDITLABELW, Convert.ToInt16(SelectedIndices[0]), 0, true);
        }
    }

    public class TabControlDevComp : AlleVia.Common.UserInterfaces.Controls.TabControlC {
        private const int TCM_FIRST = 0x1300;      // Tab control messages        
        private const int TCM_SETCURSEL = (TCM_FIRST + 12);      //   0x130C
        private const int TCM_SETCURFOCUS = (TCM_FIRST + 48);      //   0x1330
        protected bool mAllowPageSelection = true;
        protected System.Windows.Forms.HelpProvider mTabHelpPropvider;

        /// <summary>
        /// 默认值：true
        /// </summary>
        [System.ComponentModel.DefaultValue(true)]
        public bool AllowPageSelection {
            get { return mAllowPageSelection; }
            set { mAllowPageSelection = value; }
        }
        public TabControlDevComp(): base() {
            // Help is copied from the attached control of the newly selected page each time the
            // selected tab changes.
            this.SelectedTabChanged += delegate(object s, DevComponents.DotNetBar.SuperTabStripSelectedTabChangedEventArgs e) {
                AlleVia.SMAP.Base.Controls.Utils.CopyHelp(SelectedTab.AttachedControl, this, mTabHelpPropvider);
            };
        }        
        [System.ComponentModel.DefaultValue(typeof(HelpProvider), null)]
        public System.Windows.Forms.HelpProvider TabHelpPropvider {
            get { return mTabHelpPropvider; }
            set { mTabHelpPropvider = value; }
        }

        protected override void WndProc(ref Message m) {
            // While AllowPageSelection is false, this message never reaches the base, so a
            // selection made through it is dropped. All other messages pass through unchanged.
            if (m.Msg == TCM_SETCURSEL) {
                if (mAllowPageSelection)
                    base.WndProc(ref m);
            }
            else
                base.WndProc(ref m);
        }
    }
    public class TabControl : System.Windows.Forms.TabControl {
        private const int TCM_FIRST = 0x1300;      // Tab control messages        
        private const int TCM_SETCURSEL = (TCM_FIRST + 12);      //   0x130C
        private const int TCM_SETCURFOCUS = (TCM_FIRST + 48);      //   0x1330
        protected bool mAllowPageSelection = true;
        protected System.Windows.Forms.HelpProvider mTabHelpPropvider;
        
        /// <summary>
        /// 默认值：true
        /// </summary>
        [System.ComponentModel.DefaultValue(true)]
        public bool AllowPageSelection {
            get { return mAllowPageSelection; }
            set { mAllowPageSelection = value; }
        }
        [System.ComponentModel.DefaultValue(typeof(HelpProvider), null)]
        public System.Windows.Forms.HelpProvider TabHelpPropvider {
            get { return mTabHelpPropvider; }
            set { mTabHelpPropvider = value; }
        }

        protected override void WndProc(ref Message m) {
            // The same gate applies here: TCM_SETCURSEL is swallowed unless AllowPageSelection is
            // true.
            if (m.Msg == TCM_SETCURSEL) {
                if (mAllowPageSelection)
                    base.WndProc(ref m);
            }
            else
                base.WndProc(ref m);
        }
        protected override void OnSelectedIndexChanged(EventArgs e) {
            // Help is copied before the base raises SelectedIndexChanged, so handlers already find
            // the new page's help on the tab control.
            AlleVia.SMAP.Base.Controls.Utils.CopyHelp(SelectedTab, this, mTabHelpPropvider);
            base.OnSelectedIndexChanged(e);
        }
        public void RaiseSelectedIndexChanged() {
        }

    }
}
