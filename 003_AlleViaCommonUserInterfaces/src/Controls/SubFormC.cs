/*
 * Groups a SuperValidator, an ErrorProvider and a red Highlighter, all created in
 * InitializeComponent, and exposes the validators attached to its child controls. The Validators
 * property walks the child tree through ScanValidators and collects up to three validators per
 * control from vlValidator. Accept passes a visitor over this control, its helper components, its
 * children and then those collected validators. Children that are themselves visitable recurse on
 * their own. OnMouseMove shows or hides the tooltip owned by the hosting FormC.
 */
using DevComponents.DotNetBar.Validator;

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace AlleVia.Common.UserInterfaces.Controls
{
    /// <summary>
    /// Validated custom controls
    /// </summary>
    [ToolboxItem(true)]
	[Description("Validated custom controls")]
    public partial class SubFormC : ControlC, IVisitable
    {
        #region Properties

        /// <summary>
        /// Used to validate controls
        /// </summary>
        public SuperValidator vlValidator;

        /// <summary>
        /// Used to validate controls
        /// </summary>
        protected internal ErrorProvider epProvider;

        /// <summary>
        /// Changes Tabs controls color to mark errors
        /// </summary>
        public Highlighter hlRed;

        #endregion

        /// <summary>
        /// InitializeComponent must run first, because the lines below set properties on components
        /// it creates.
        /// </summary>
        public SubFormC() : base()
        {
            InitializeComponent();

            langRes1.ControlClass = "";
            langRes1.Namespace = "";

			// The designer sets only the focus color, so the container is assigned here and the
			// color is replaced with the shared default.
			hlRed.ContainerControl = this;
			hlRed.FocusHighlightColor = Defaults.DotNetBar_HighLighter_HighlightColor;

			// These assignments go through the hiding properties below, which store the defaults
			// whatever value is passed.
			AutoScaleDimensions = Defaults.AutoscaleDimensions;
			AutoScaleMode = Defaults.Autoscale;
		}

		#region Overrides

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		[DefaultValue(AutoScaleMode.Dpi)]
		public new AutoScaleMode AutoScaleMode
		{
			get => base.AutoScaleMode;
			// The setter ignores the value and always stores Defaults.Autoscale, so neither
			// designer code nor callers can change the scaling mode.
			set => base.AutoScaleMode = Defaults.Autoscale;
		}

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public new SizeF AutoScaleDimensions
		{
			get => base.AutoScaleDimensions;
			// Likewise, any assigned size is discarded in favour of Defaults.AutoscaleDimensions.
			set => base.AutoScaleDimensions = Defaults.AutoscaleDimensions;
		}

		protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);

            // Tooltips come from the enclosing FormC's ttToolTip, so on any other form, or with no
            // form, nothing more happens.
            FormC Frm = this.FindForm() as FormC;
            if (Frm == null) return;

            // Only the direct child under the pointer is checked, because GetChildAtPoint does not
            // descend into nested children.
            IWithToolTip I = this.GetChildAtPoint(e.Location) as IWithToolTip;
            // When the pointer is over no IWithToolTip child, any visible tooltip is hidden, while
            // a child with blank text leaves the tooltip as it is.
            if (I != null)
            {
                // A tooltip is shown only when none is already up, so repeated moves over the same
                // child do not show it again.
                if (!string.IsNullOrWhiteSpace(I.ToolTipC) && (I as Control).Visible && !Frm.ttToolTip.IsTooltipVisible)
                {
                    Frm.ttToolTip.CheckTooltipPosition = false;
                    Frm.ttToolTip.PositionBelowControl = false;
                    Frm.ttToolTip.ShowTooltip(I as Control);
                }
            }
            else
                if (Frm.ttToolTip.IsTooltipVisible) Frm.ttToolTip.HideTooltip();
        }

        #endregion

        #region IVisitable Members

        public override void Accept(IVisitor Visitor)
        {
            // The visiting order is this control, then the four components, then the children,
            // then the validators.
            Visitor.GetVisitorForType<SubFormC>().Visit(this);

            Visitor.GetVisitorForType<SuperValidator>().Visit(vlValidator);
            Visitor.GetVisitorForType<ErrorProvider>().Visit(epProvider);
            Visitor.GetVisitorForType<Highlighter>().Visit(hlRed);
            Visitor.GetVisitorForType<LangRes>().Visit(langRes1);

            foreach (Control C in this.Controls)
            {
                // Skips children whose type full name is the DevComponents validator namespace
                // followed by exactly one character; longer names under that namespace are still
                // visited.
                if (!(C.GetType().FullName.StartsWith("DevComponents.DotNetBar.Validator.") &&
                      C.GetType().FullName.Length == "DevComponents.DotNetBar.Validator.".Length + 1))
                {
                    // Visitable children handle their own recursion, while others get only the
                    // generic Control visitor, so their nested children are not visited here.
                    IVisitable V = C as IVisitable;
                    if (V == null)
                        Visitor.GetVisitorForType<Control>().Visit(C);
                    else
                        V.Accept(Visitor);
                }
            }
            foreach (ValidatorBase VB in Validators)
            {
                IVisitable V = VB as IVisitable;
                if (V != null)
                    V.Accept(Visitor);
                else
                    Visitor.GetVisitorForType<ValidatorBase>().Visit(VB);
            }
        }

        #endregion

        /// <summary>
        /// All possible validators associated with this control
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public List<ValidatorBase> Validators
        {
            get
            {
                // A new list is built on each read, so changing it does not affect vlValidator.
                List<ValidatorBase> VldList = new List<ValidatorBase>();

                foreach (Control C in this.Controls)
                    ScanValidators(VldList, C);

                return VldList;
            }
        }

        /// <summary>
        /// Search recursively for containter controls children when looking for validators associated with them 
        /// </summary>
        private void ScanValidators(List<ValidatorBase> VldList, Control Contrl)
        {
            // Each control has three validator slots, so one with validators in slots 1 and 3 adds
            // two entries.
            ValidatorBase VB = vlValidator.GetValidator1(Contrl);
            if (VB != null) VldList.Add(VB);
            VB = vlValidator.GetValidator2(Contrl);
            if (VB != null) VldList.Add(VB);
            VB = vlValidator.GetValidator3(Contrl);
            if (VB != null) VldList.Add(VB);

            foreach (Control C in Contrl.Controls)
                ScanValidators(VldList, C);
        }
    }
}
