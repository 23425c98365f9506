using System.Windows.Forms;
using System.ComponentModel.Design;
using System.ComponentModel;
using System.Drawing;
using AlleVia.Common.UserInterfaces.Properties;
using System;

namespace AlleVia.Common.UserInterfaces.Controls
{
   /// <summary>
   /// OK Button
   /// </summary>
   [ToolboxItem(true)]
   [Description("Decorated OK button for forms")]
   public class ButtonOK : ButtonC
   {
      /// <summary>
      /// Change service
      /// </summary>
      IComponentChangeService _changeService;
      /// <summary>
      /// Constructor
      /// </summary>
      public ButtonOK()
         : base()
      {
         //set defaults
         if (Defaults.ShowButtonIcons)
            this.Image = Resources.OKButton.ToBitmap();
         // These defaults are applied even when no icon is shown because ShowButtonIcons is off.
         this.ImagePosition = DevComponents.DotNetBar.eImagePosition.Left;
         this.ImageTextSpacing = 5;
      }
      protected override void OnParentChanged(EventArgs e)
      {
         base.OnParentChanged(e);
         if (this.Parent != null)
         {
            Form form = this.FindForm();
            if (form != null)
            {
               //this sets the form's default button - has effect only when pressed enter - cancel button is not assigned
               form.AcceptButton = this;
            }
         }
      }
      /// <summary>
      /// Visit method
      /// </summary>
      /// <param name="Visitor">Visitor</param>
      public override void Accept(IVisitor Visitor)
      {
         Visitor.GetVisitorForType<ButtonOK>().Visit(this);
      }
      public override ISite Site
      {
         set
         {
            // This is to update the text immediatelly when the object is set for the first time to its default text from the name (to nearest lawful name part)
            _changeService = (IComponentChangeService)GetService(typeof(IComponentChangeService));
            // The handler is detached from the old site's service before the site changes, so it
            // is never attached twice.
            if (_changeService != null) _changeService.ComponentChanged -= OnComponentChanged;
            base.Site = value;
            // Outside the designer no change handler is attached.
            if (!DesignMode) return;
            _changeService = (IComponentChangeService)GetService(typeof(IComponentChangeService));
            if (_changeService != null)
               _changeService.ComponentChanged += OnComponentChanged;
         }
         get
         {
            return base.Site;
         }
      }
      private void OnComponentChanged(object sender, ComponentChangedEventArgs ce)
      {
         ButtonOK ctrl = ce.Component as ButtonOK;
         if (ctrl == null || !ctrl.DesignMode) return;
         if (((IComponent)ce.Component).Site == null || ce.Member == null || ce.Member.Name != "Text") return;
         // Only when the text still equals the control name, as the designer sets on drop, it
         // becomes "OK"; the handler is detached first so this assignment does not re-enter it.
         if (ce.Member.Name == "Text" && ctrl.Text == ctrl.Name)
         {
            _changeService.ComponentChanged -= OnComponentChanged;
            ctrl.Text = "OK";
         }
      }
   }
}
