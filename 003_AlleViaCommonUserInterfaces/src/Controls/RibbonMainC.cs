/*
 * Main-form ribbon that forces the shared form font, records the accumulated scaling applied
 * through ScaleControl in CurrentScaleFactor, and trims itself during layout when it carries no
 * tabs. A Layout handler attached in the constructor removes the second quick-toolbar item when it
 * is a separator on forms without an icon, and shrinks the ribbon to its strip height when no
 * RibbonTabItem is present, using the scale factor to pick a caption height. Accept hands the
 * visitor the ribbon itself, then the strip items, the ribbon items and the quick-toolbar items.
 */
using DevComponents.DotNetBar;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace AlleVia.Common.UserInterfaces.Controls
{
    /// <summary>
    /// Ribbon bar for the main application form
    /// </summary>
    [Description("Ribbon bar for the main application form")]
    [ToolboxItem(true)]
    public class RibbonMainC : RibbonControl, IVisitable
    {
        /// <summary>
        /// Hack - entire suite is resized by this amount by the IDE,
        /// but component sizes stay as compiled - use this to save state
        /// and resize manually in Updaters.Begin()
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public SizeF CurrentScaleFactor = new SizeF(1f, 1f);

        /// <summary>
        /// Constructor
        /// </summary>
        public RibbonMainC()
        {
            // The font is swapped only when its family differs, keeping size and style.
            if (Font.Name != Defaults.Style_FormFontName)
            {
                base.Font = new Font(Defaults.Style_FormFontName, Font.Size, Font.Style, Font.Unit, Font.GdiCharSet, Font.GdiVerticalFont);
            }
            RibbonStrip.UseHook = Defaults.UseHook;
            // CurrentScaleFactor is still 1 by 1 here, so the height starts at the strip's own
            // height; later scaling is recorded through ScaleControl.
            Size = new Size(Size.Width, (int)Math.Round(RibbonStrip.Height * CurrentScaleFactor.Height));
            Layout += (s,e) =>
            { 
                // A null ParentForm makes this comparison false, so the separator removal and
                // caption changes happen only on a form that exists and hides its icon.
                if (ParentForm?.ShowIcon == false)
                {
                    SubItemsCollection QATSub = RibbonStrip.QuickToolbarItems;
                    // With more than two quick-toolbar items and a Separator in second place, that
                    // separator is removed; the check runs on every layout pass, so another
                    // separator that moves into that slot is removed on a later pass too.
                    if (QATSub.Count > 2 && QATSub[1] is Separator)
                    {
                        QATSub.RemoveAt(1);
                    }
                }
                // A positive MinimumSize height skips the tab-less shrinking below.
                if (MinimumSize.Height > 0) return;
                bool TabIncluded = false;
                foreach (object objTab in Items)
                {
                    if (objTab is RibbonTabItem)
                    {
                        TabIncluded = true;
                        break;
                    }
                }
                // Without any RibbonTabItem among the items the ribbon collapses to the strip
                // alone.
                if (!TabIncluded)
                {
                    Size = new Size(Size.Width, RibbonStrip.Height);
                    if (ParentForm?.ShowIcon == false)
                    {
                        TabGroupHeight = 0;
                        // Exactly 1 means no scaling was recorded and the caption gets 26; any
                        // other factor, larger or smaller, gets 20.
                        if (CurrentScaleFactor.Height == 1f)
                        {
                            RibbonStrip.CaptionHeight = 26;
                        }
                        else
                        {
                            RibbonStrip.CaptionHeight = 20;
                        }
                    }
                }
            };
        }

        #region Properties
        /// <summary>
        /// Use form font
        /// </summary>
        [Browsable(false)]
        public new Font Font
        {
            get { return base.Font; }
            set { base.Font = new Font(Defaults.Style_FormFontName, value.Size, value.Style, value.Unit, value.GdiCharSet, value.GdiVerticalFont); }
        }
        /// <summary>
        /// Gets or sets whether control is expanded or not. When control is expanded both the tabs and the tab ribbons are visible.
        /// </summary>
        [Browsable(true)]
        [Category("Layout")]
        [DefaultValue(false)]
        [Description("Gets or sets whether control is expanded or not. When control is expanded both the tabs and the tab ribbons are visible.")]
        [DevCoBrowsable(true)]
        public new bool Expanded
        {
            get
            {
                return base.Expanded;
            }
            set
            {
                base.Expanded = value;
            }
        }
        /// <summary>
        /// Track scale factor modifications
        /// </summary>
        protected override void ScaleControl(SizeF factor, BoundsSpecified specified)
        {
            base.ScaleControl(factor, specified);
            // Each relative factor other than 1 is multiplied in, a scale-down as well.
            if (factor.Width != 1f || factor.Height != 1f)
            {
                // Factors are multiplied into the running total; scaling by 1.5 and then by 0.5
                // leaves 0.75.
                CurrentScaleFactor = new SizeF(CurrentScaleFactor.Width * factor.Width, CurrentScaleFactor.Height * factor.Height);
            }
        }
        #endregion

        #region Visitor pattern
        /// <summary>
        /// Accept the visitor asking for method of this type
        /// </summary>
        /// <param name="Visitor">Visitor requesting action</param>
        public void Accept(IVisitor Visitor)
        {
            Visitor.GetVisitorForType<RibbonMainC>().Visit(this);
            // Controls are scanned for the RibbonStrip, whose items are visited one by one,
            // handing over to items that accept visitors themselves.
            foreach (var Control in Controls)
            {
                if (Control is RibbonStrip)
                {
                    RibbonStrip Rb = Control as RibbonStrip;
                    foreach (BaseItem Control2 in Rb.Items)
                    {
                        IVisitable Visitable = Control2 as IVisitable;
                        if (Visitable == null)
                        {
                            Visitor.GetVisitorForType<BaseItem>().Visit(Control2);
                        }
                        else
                        {
                            Visitable.Accept(Visitor);
                        }
                    }
                }
                if (Control is RibbonTabItem)
                {
                    Visitor.GetVisitorForType<RibbonTabItem>().Visit(Control as RibbonTabItem);
                }
            }
            // The ribbon's own Items follow the strip items, with the same split between
            // self-visiting items and the generic BaseItem visitor.
            foreach (BaseItem Control in Items)
            {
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
            foreach (BaseItem Control in QuickToolbarItems)
            {
                IVisitable Visitable = Control as IVisitable;
                if (Visitable == null)
                {
                    // Caption items and separators on the quick toolbar are passed over unless
                    // they implement IVisitable.
                    if (!(Control is SystemCaptionItem) && !(Control is Separator))
                    {
                        Visitor.GetVisitorForType<BaseItem>().Visit(Control);
                    }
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
