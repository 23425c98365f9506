using System;
using System.Linq;
using System.ComponentModel;

namespace AlleVia.Common.UserInterfaces.Controls
{
   /// <summary>
   /// Button, that switches between form modes
   /// </summary>
   [ToolboxItem(true)]
   [Description("Button, that switches the form between basic and advanced mode")]
   public class ButtonFormModeSwitch : ButtonC, IVisitable
   {
      /// <summary>
      /// Form modes
      /// </summary>
      public enum Mode
      {
         /// <summary>
         /// Basic mode
         /// </summary>
         BASIC,
         /// <summary>
         /// Advanced mode
         /// </summary>
         ADVANCED
      }
      /// <summary>
      /// Do not change directly from code, use property
      /// This is here to be set manually from design.
      /// </summary>
      private Mode _formmode;

      /// <summary>
      /// Constructor
      /// </summary>
      public ButtonFormModeSwitch() : base()
      {
         // The sub-item names "optBasic" and "optAdvanced" are the keys every property below uses
         // to look them up in SubItems; renaming one breaks those lookups.
         ButtonItemC subItemBasic = new ButtonItemC("optBasic", "Basic");
         subItemBasic.Tooltip = "Show less";
         subItemBasic.Click += new EventHandler(optBasic_Click);
         this.SubItems.Add(subItemBasic);
         ButtonItemC subItemAdvanced = new ButtonItemC("optAdvanced", "Advanced");
         subItemAdvanced.Tooltip = "Show more";
         subItemAdvanced.Click += new EventHandler(optAdvanced_Click);
         this.SubItems.Add(subItemAdvanced);
         // FormMode is set last, after both sub-items exist, because OnModeChange reads their text
         // to set the button caption.
         this.Click += new EventHandler(this_Click);
         // The field already defaults to BASIC, so this assignment returns early and the caption
         // set by OnModeChange is not applied here.
         this.FormMode = Mode.BASIC;
      }

      /// <summary>
      /// Selected form mode
      /// </summary>
      [Browsable(true)]
      [Description("Selected form mode")]
      [DefaultValue(Mode.BASIC)]
      public Mode FormMode
      {
         get
         {
            return _formmode;
         }
         set
         {
            // Repeated assignment of the same mode raises no ModeChanged and does not refresh the
            // caption.
            if (_formmode == value) return;
            _formmode = value;
            OnModeChange(EventArgs.Empty);
         }
      }
      /// <summary>
      /// General text for button. IN FACT, it returns the text of the other mode, because the
      /// current mode is displayed on the main button.
      /// </summary>
      [Browsable(true)]
      [Description("Text for button")]
      [DefaultValue("Basic")]
      public override string Text
      {
         get
         {
            // The main button shows the mode it switches to, so in BASIC this returns the advanced
            // text and the reverse.
            return SubItems[FormMode == Mode.BASIC ? "optAdvanced" : "optBasic"].Text;
         }
         set
         {
               // IN FACT, WE DO NOT ASSIGN IT, because the text on button is the control of basic/advanced
         }
      }

      /// <summary>
      /// Text for advanced mode
      /// </summary>
      [Browsable(true)]
      [Description("Text for the advanced mode")]
      [DefaultValue("Advanced")]
      public string AdvancedText
      {
         get
         {
            return SubItems["optAdvanced"].Text;
         }
         set
         {
            SubItems["optAdvanced"].Text = value;
            // The caption shows the other mode's text, yet this raises TextChanged only while that
            // text is not the one on display.
            if (FormMode == Mode.ADVANCED)
               OnTextChanged(EventArgs.Empty);
         }
      }
      /// <summary>
      /// ToolTip for the advanced mode
      /// </summary>
      [Browsable(true)]
      [Description("Tooltip for the advanced mode")]
      [DefaultValue("Show more")]
      public string AdvancedToolTip
      {
         get
         {
            return SubItems["optAdvanced"].Tooltip;
         }
         set
         {
            SubItems["optAdvanced"].Tooltip = value;
         }
      }
      /// <summary>
      /// Text for the basic mode
      /// </summary>
      [Browsable(true)]
      [Description("Text for the basic mode")]
      [DefaultValue("Basic")]
      public string BasicText
      {
         get
         {
            return SubItems["optBasic"].Text;
         }
         set
         {
            SubItems["optBasic"].Text = value;
            // Same rule as AdvancedText: TextChanged is raised only in the mode whose text is not
            // shown on the caption.
            if (FormMode == Mode.BASIC) OnTextChanged(EventArgs.Empty);
         }
      }
      /// <summary>
      /// Tooltip for the basic mode
      /// </summary>
      [Browsable(true)]
      [Description("Tooltip for the basic mode")]
      [DefaultValue("Show less")]
      public string BasicToolTip
      {
         get
         {
            return SubItems["optBasic"].Tooltip;
         }
         set
         {
            SubItems["optBasic"].Tooltip = value;
         }
      }
      /// <summary>
      /// Event, which is invoked, when mode is rewritten
      /// </summary>
      [Description("Event invoked, when mode changes")]
      public event EventHandler ModeChanged;

      /// <summary>
      /// Visit method
      /// </summary>
      /// <param name="Visitor">Visitor</param>
      public override void Accept(IVisitor Visitor)
      {
         Visitor.GetVisitorForType<ButtonFormModeSwitch>().Visit(this);
      }

      /// <summary>
      /// Invokes ModeChange event
      /// </summary>
      /// <param name="e">Event args</param>
      protected virtual void OnModeChange(EventArgs e)
      {
         // The caption is set before ModeChanged is raised, so handlers already see the new text.
         if (FormMode == Mode.ADVANCED)
            base.Text = SubItems["optBasic"].Text;
         else
            base.Text = SubItems["optAdvanced"].Text;
         if (ModeChanged != null) ModeChanged(this, e);
         this.OnTextChanged(EventArgs.Empty);
      }

      #region Event handlers
      private void this_Click(object Sender, EventArgs E)
      {
         // A click on the main button toggles the mode; a sub-item click sets one mode, and
         // choosing the current mode does nothing.
         if (FormMode == Mode.ADVANCED)
            FormMode = Mode.BASIC;
         else
            FormMode = Mode.ADVANCED;
      }
      private void optAdvanced_Click(object Sender, EventArgs E)
      {
         FormMode = Mode.ADVANCED;
      }
      private void optBasic_Click(object sender, EventArgs e)
      {
         FormMode = Mode.BASIC;
      }
      #endregion

   }
}
