using DevComponents.DotNetBar;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace AlleVia.Common.UserInterfaces.Controls
{
    /// <summary>
    /// General main menu strip for forms
    /// </summary>
    [Description("General main menu strip for forms")]
    [ToolboxItem(true)]
    public class MainMenuC : Bar, IVisitable
    {
        /// <summary>
        /// Constructor
        /// </summary>
        public MainMenuC()
        {
            // The menu bar docks at the top and is transparent so the form background shows
            // through behind it.
            MenuBar = true;
            Dock = DockStyle.Top;
            BackColor = Color.Transparent;
            AutoSize = true;
            Style = eDotNetBarStyle.OfficeMobile2014;
            if (Font.Name != Defaults.Style_FormFontName)
            {
                base.Font = new Font(Defaults.Style_FormFontName, Font.Size, Font.Style, Font.Unit, Font.GdiCharSet, Font.GdiVerticalFont);
            }
            ThemeAware = Defaults.DotNetBar_ThemeAware;
            UseHook = Defaults.UseHook;
        }

        #region Properties
        /// <summary>
        /// Gets or sets whether ribbon control is aware of themes
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public new bool ThemeAware
        {
            get { return base.ThemeAware; }
            // The assigned value is ignored, so the control always uses the library-wide default.
            set { base.ThemeAware = Defaults.DotNetBar_ThemeAware; }
        }
        /// <summary>
        /// Gets or sets whether standard dotnetbar action paths get hooked in
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public new bool UseHook
        {
            get { return base.UseHook; }
            // The assigned value is ignored, so the control always uses the library-wide default.
            set { base.UseHook = Defaults.UseHook; }
        }
        /// <summary>
        /// Use form font
        /// </summary>
        [Browsable(false)]
        public new Font Font
        {
            get { return base.Font; }
            set { base.Font = new Font(Defaults.Style_FormFontName, value.Size, value.Style, value.Unit, value.GdiCharSet, value.GdiVerticalFont); }
        }
        #endregion

        #region Visitor pattern
        /// <summary>
        /// Accept the visitor asking for method of this type
        /// </summary>
        /// <param name="Visitor">Visitor requesting action</param>
        public virtual void Accept(IVisitor Visitor)
        {
            // The bar itself is visited first, and then each top-level item is visited.
            Visitor.GetVisitorForType<MainMenuC>().Visit(this);
            foreach (BaseItem Control in Items)
            {
                // Items that do not implement IVisitable get the generic BaseItem visitor.
                // Visitable items dispatch themselves and may walk their own children.
                IVisitable Visitable = Control as IVisitable;
                if (Visitable == null)
                {
                    Visitor.GetVisitorForType<BaseItem>().Visit(Control);
                }
                else
                {
                    Visitable.Accept(Visitor);
                }
            }
        }
        #endregion
    }
}
