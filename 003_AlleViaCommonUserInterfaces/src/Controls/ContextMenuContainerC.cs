/*
 * Builds a DotNetBar context menu bar that uses the OfficeMobile2014 style, the default form font
 * family and default theme and hook settings, and lets visitors walk it. The hiding ThemeAware,
 * UseHook and Font properties replace any assigned value with the defaults.
 */
using System.ComponentModel;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using System.Drawing;

namespace AlleVia.Common.UserInterfaces.Controls
{
	/// <summary>
	/// Represents context menu bar that applies the default style and font and supports visitors
	/// </summary>
	[Description("Context menu holder")]
	[ToolboxItem(true)]
	public class ContextMenuContainerC : ContextMenuBar, IVisitable
	{
		/// <summary>
		/// Creates new instance of the class.
		/// </summary>
		public ContextMenuContainerC()
			: base()
		{
			this.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeMobile2014;
            // The font is rebuilt only when the family differs; size, style, unit and charset are
            // kept.
            if (this.Font.Name != Defaults.Style_FormFontName)
                base.Font = new Font(Defaults.Style_FormFontName, this.Font.Size, this.Font.Style, this.Font.Unit, this.Font.GdiCharSet, this.Font.GdiVerticalFont);
            
            this.ThemeAware = Defaults.DotNetBar_ThemeAware;
            this.UseHook = Defaults.UseHook;
        }

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public new bool ThemeAware
        {
            get { return base.ThemeAware; }
            // The assigned value is ignored and the default is written instead, so designer or
            // code assignments have no effect.
            set { base.ThemeAware = Defaults.DotNetBar_ThemeAware; }
        }

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public new bool UseHook
        {
            get { return base.UseHook; }
            set { base.UseHook = Defaults.UseHook; }
        }

        [Browsable(false)]
        public new Font Font
        {
            get { return base.Font; }
            // Assigning Arial 9pt bold gives the default family at 9pt bold.
            set { base.Font = new Font(Defaults.Style_FormFontName, value.Size, value.Style, value.Unit, value.GdiCharSet, value.GdiVerticalFont); }
        }
        
        public new void SetContextMenuEx(Control control, BaseItem value)
        {
            // A non-null menu marks the grid as having a context menu; null clears the flag.
            if (control is DataGridC)
                ((DataGridC)control).HasContextMenu = value != null;

            base.SetContextMenuEx(control, value);
        }

        #region IVisitable Members

        public virtual void Accept( IVisitor Visitor )
        {
            // The container is visited first, then each item in Items, in order.
            Visitor.GetVisitorForType<ContextMenuContainerC>().Visit( this );

            foreach( BaseItem BI in this.Items )
            {
                IVisitable V = BI as IVisitable;
                // Items that are not IVisitable go to the BaseItem visitor; the others dispatch
                // through their own Accept.
                if( V == null )
                    Visitor.GetVisitorForType<BaseItem>().Visit( BI );
                else
                    V.Accept( Visitor );
            }
        }

        #endregion
    }
}
