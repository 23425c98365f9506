using System.Windows.Forms;
using DevComponents.DotNetBar;

namespace AlleVia.Common.UserInterfaces.DotNetBar {
    /// <summary>
    /// Panel toolbar for implementing various settings for the user interface
    /// </summary>
    public class PanelToolbar : Bar {
        /// <summary>
        /// Toolbar whose buttons all follow one style, shared by every instance through
        /// ToolbarButtonStyle.
        /// </summary>
        public PanelToolbar() {
            this.AntiAlias = false;
            this.Dock = DockStyle.Top;
            this.RoundCorners = false;
        }

        /// <summary>
        /// Applies the current toolbar button style when the control is created.
        /// </summary>
        protected override void OnCreateControl() {
            base.OnCreateControl();
            // Applies the shared style so a toolbar created after a style change still matches the
            // others.
            this.SetButtonsStyle(ToolbarButtonStyle);
        }

        /// <summary>
        /// Sets the buttons style
        /// </summary>
        /// <param name="style">style to apply</param>
        public void SetButtonsStyle(eButtonStyle style) {
            // Reapplies ForeColor from the colour scheme along with the style. Only ButtonItem and
            // LabelItem entries are touched.
            foreach(BaseItem ctrl in Items) {
                if(ctrl is ButtonItem) {
                    ((ButtonItem)ctrl).ButtonStyle = style;
                    ((ButtonItem)ctrl).ForeColor = this.ColorScheme.ItemText;
                }
                if(ctrl is LabelItem) {
                    ((LabelItem)ctrl).ForeColor = this.ColorScheme.ItemText;
                }
            }
        }

        /// <summary>
        /// Gets the toolbar button style
        /// </summary>
        public static eButtonStyle ToolbarButtonStyle { get; private set; }

        /// <summary>
        /// Changes the button style
        /// </summary>
        /// <param name="ctrls">collection of main form controls</param>
        /// <param name="style">style to apply</param>
        public static void ChangeBarButtonStyle(Control.ControlCollection ctrls, eButtonStyle style) {
            // The static style is set before the walk so the recursive overload reads the new
            // value.
            ToolbarButtonStyle = style;
            ChangeBarButtonStyle(ctrls);
        }

        private static void ChangeBarButtonStyle(Control.ControlCollection ctrls) {
            foreach(Control c in ctrls) {
                // Recurses first, so toolbars nested at any depth inside other controls are
                // reached.
                ChangeBarButtonStyle(c.Controls);
                if(c is PanelToolbar)
                    ((PanelToolbar)c).SetButtonsStyle(ToolbarButtonStyle);
            }
        }
    }
}
