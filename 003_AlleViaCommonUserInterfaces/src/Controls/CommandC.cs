using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.ComponentModel;
using DevComponents.DotNetBar;

namespace AlleVia.Common.UserInterfaces.Controls
{
   /// <summary>
   /// Command
   /// </summary>
   [ToolboxItem(true)]
   [Description("Command for various controls")]
   public class CommandC : DevComponents.DotNetBar.Command, IWithToolTip, IVisitable, System.ComponentModel.ISupportInitialize
   {
      /// <summary>
      /// For design, ToolTip string.
      /// </summary>
      private string _tooltip = "";
      /// <summary>
      /// For design, Toolbar text.
      /// </summary>
      private string _tbText = "";
      /// <summary>
      /// For design, menu text.
      /// </summary>
      private string _mnTxt = "";
      /// <summary>
      /// For design, shct.
      /// </summary>
      private eShortcut _shortcut;
      /// <summary>
      /// Sources
      /// </summary>
      List<ICommandSource> _sources = new List<ICommandSource>();

      /// <summary>
      /// Constructor
      /// </summary>
      public CommandC()
         : base()
      {
         // Setting "" over the initial "" raises no change event.
         this.ToolTipC = string.Empty;
      }

      /// <summary>
      /// Constructor
      /// </summary>
      /// <param name="c">Icontainer</param>
      public CommandC(System.ComponentModel.IContainer c)
         : base(c)
      {
         this.ToolTipC = string.Empty;
         // This constructor sets _shortcut explicitly; the parameterless one leaves it at the
         // field's default.
         this._shortcut = eShortcut.None;
      }

      /// <summary>
      /// ToolTip text changed event
      /// </summary>
      [Description("Tool tip text has been changed")]
      public event EventHandler ToolTipCChanged;
      /// <summary>
      /// Invokes ToolTipChange event
      /// </summary>
      /// <param name="e">Event args</param>
      protected virtual void OnToolTipCChanged(EventArgs e)
      {
         // The tooltip is pushed to the sources before handlers run, so they see it already
         // applied.
         this.SetToolTip();
         if (ToolTipCChanged != null)
            ToolTipCChanged(this, e);
      }

      /// <summary>
      /// Command source registered
      /// </summary>
      /// <param name="source">source</param>
      public override void CommandSourceRegistered(ICommandSource source)
      {
         base.CommandSourceRegistered(source);
         // Sources are tracked here because SetShortcuts walks this list; a source registered
         // twice is listed twice.
         _sources.Add(source);
      }
      /// <summary>
      /// Command source unregistered
      /// </summary>
      /// <param name="source">Source</param>
      public override void CommandSourceUnregistered(ICommandSource source)
      {
         base.CommandSourceUnregistered(source);
         _sources.Remove(source);
      }

      /// <summary>
      /// Sets sources tooltip
      /// </summary>
      private void SetToolTip()
      {
         // One value is written under every tooltip property name a source might use.
         base.SetValue("ToolTipC", this.ToolTipC); // this sets the ToolTipC property of the sources from the Command
         base.SetValue("ToolTip", this.ToolTipC);
         base.SetValue("ToolTipText", this.ToolTipC);
         base.SetValue("Tooltip", this.ToolTipC);
      }
      /// <summary>
      /// Sets sources shortcut
      /// </summary>
      private void SetShortcuts()
      {
         // Each source's shortcuts are replaced, not added to; eShortcut.None leaves the list
         // empty.
         foreach (var source in _sources)
         {
            // Set shortcuts in the way, that it properly works
            if (source is ToolStripMenuItemC)
            {
               ToolStripMenuItemC item = source as ToolStripMenuItemC;
               item.Shortcuts.Clear();
               if (_shortcut != eShortcut.None) item.Shortcuts.Add(_shortcut);
            }
            else if (source is ButtonC)
            {
               ButtonC item = source as ButtonC;
               item.Shortcuts.Clear();
               if (_shortcut != eShortcut.None) item.Shortcuts.Add(_shortcut);
            }
            else if (source is ButtonItemC)
            {
               ButtonItemC item = source as ButtonItemC;
               item.Shortcuts.Clear();
               if (_shortcut != eShortcut.None) item.Shortcuts.Add(_shortcut);
            }
            else if (source is ButtonItem) // we have to test this after ButtonItemC
            {
               ButtonItem item = source as ButtonItem;
               item.Shortcuts.Clear();
               if (_shortcut != eShortcut.None) item.Shortcuts.Add(_shortcut);
            }
         }
      }

      #region Design
      /// <summary>
      /// Tooltip
      /// </summary>
      [Category("Appearance")]
      [DefaultValue("")]
      [Description("Tooltip text to show")]
      public string ToolTipC
      {
         get
         {
            return _tooltip;
         }
         set
         {
            bool _new = _tooltip != value;
            _tooltip = value;
            if (_tooltip == null) _tooltip = "";
            if (_new) OnToolTipCChanged(EventArgs.Empty);
         }
      }
      /// <summary>
      /// Toolbar text
      /// </summary>
      [Category("Appearance")]
      [DefaultValue("")]
      [Description("Text to use in CAD toolbar")]
      public string ToolBarText
      {
         get
         {
            return _tbText;
         }
         set
         {
            _tbText = value;
            if (_tbText == null) _tbText = string.Empty;
         }
      }
      /// <summary>
      /// Menu text
      /// </summary>
      [Category("Appearance")]
      [DefaultValue("")]
      [Description("Text to use on CAD button")]
      public string MenuText
      {
         get
         {
            return _mnTxt;
         }
         set
         {
            _mnTxt = value;
            if (_mnTxt == null) _mnTxt = string.Empty;
         }
      }
      #endregion

      /// <summary>
      /// If true, disables shortcut clearing, when the shortcuts are hooked with AlleVia keyboard hook.
      /// </summary>
      [Browsable(true)]
      [Category("Design")]
      [Description("")]
      [DefaultValue(false)]
      public bool DoNotDisableShortcutWhenHooked { get; set; }

      /// <summary>
      /// Shortcut for menuitem
      /// </summary>
      [Browsable(true)]
      [Category("Design")]
      [Description("Indicates list of shortcut keys for this item.")]
      [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
      [DefaultValue(DevComponents.DotNetBar.eShortcut.None)]
      public virtual eShortcut Shortcut // this could not be BaseItem.Shortcuts, because the items might not be inserted in form when created from code.
      {
         get
         {
            return _shortcut;
         }
         set
         {
            // While the hook is in use, assignments are ignored unless
            // DoNotDisableShortcutWhenHooked is true, so set that flag first.
            if (!Defaults.UseHook || DoNotDisableShortcutWhenHooked)
               _shortcut = value;
         }
      }

      /// <summary>
      /// Visit method
      /// </summary>
      /// <param name="Visitor">Visitor</param>
      public virtual void Accept(IVisitor Visitor)
      {
         Visitor.GetVisitorForType<CommandC>().Visit(this);
      }

      #region ISupportInitialize Members
      /// <summary>
      /// Begin init implementation
      /// </summary>
      void System.ComponentModel.ISupportInitialize.BeginInit()
      {
      }
      /// <summary>
      /// End init implementation
      /// </summary>
      void System.ComponentModel.ISupportInitialize.EndInit()
      {
         // Tooltip and shortcuts reach the sources only at run time, once initialisation ends and
         // the sources have registered.
         if (!DesignMode)
         {
            this.SetToolTip();
            this.SetShortcuts();
         }
      }

      #endregion
   }
}
