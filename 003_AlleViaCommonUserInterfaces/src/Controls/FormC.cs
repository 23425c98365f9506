using System;
using System.Collections.Generic;

using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using DevComponents.DotNetBar.Validator;
using AlleVia.Common.Persistence;
using DevComponents.DotNetBar;
using System.IO;

using System.Drawing.Imaging;

namespace AlleVia.Common.UserInterfaces.Controls {
  [Description("New base class for all the forms fromversion 11 on")]
  [ToolboxItem(false)]
  public partial class FormC : DevComponents.DotNetBar.Office2007RibbonForm, IVisitable, IStateSavable, IWin32Window, IInitializable, ILocalizable {

    private sealed class TrackTooltipVisitor : IVisitor, IVisitor<Control> {
      private FormC _f;
      internal TrackTooltipVisitor(FormC F) { _f = F; }

      IVisitor<Q> IVisitor.GetVisitorForType<Q>() {
        // Types without their own Visit get a no-op visitor, so traversal goes on instead of
        // failing on a null.
        return (this as IVisitor<Q>) ?? new DoNothingVisitor();
      }

      void IVisitor<Control>.Visit(Control Visitable) {

        Visitable.ControlAdded += _f.TrackControlChildsTooltips;
        Visitable.ControlRemoved += _f.UnTrackControlChildsTooltips;
        if (Visitable is IWithToolTip) {
          // Applies the child's current tooltip right away, so existing text shows without waiting
          // for the first change event.
          _f.ChildTooltipChange(Visitable, EventArgs.Empty);
          ((IWithToolTip)Visitable).ToolTipCChanged += _f.ChildTooltipChange;
        }
      }
    }

    private sealed class UnTrackTooltipVisitor : IVisitor, IVisitor<Control> {
      private FormC _f;
      internal UnTrackTooltipVisitor(FormC F) { _f = F; }

      IVisitor<Q> IVisitor.GetVisitorForType<Q>() {
        return (this as IVisitor<Q>) ?? new DoNothingVisitor();
      }

      void IVisitor<Control>.Visit(Control Visitable) {

        Visitable.ControlAdded -= _f.TrackControlChildsTooltips;
        Visitable.ControlRemoved -= _f.UnTrackControlChildsTooltips;
        if (Visitable is IWithToolTip) {
          ((IWithToolTip)Visitable).ToolTipCChanged -= _f.ChildTooltipChange;
          // Removes the registration so a detached control keeps no tooltip tied to this form.
          _f.ttToolTip.SetSuperTooltip(Visitable, null);
        }
      }
    }

    public enum eFormType { undefined, MainForm, ToolForm, ToolFormResizable, Special }
    protected ILRSx Lrs { get; private set; }

    /// <summary>
    /// Inherited forms may have additional Validators, which have to be provided via this property
    /// </summary>
    /// <value>
    /// List of additional Validators
    /// </value>
    [Browsable(false)]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    public System.Collections.Generic.List<ValidatorBase> Validators {
      // Builds a new list on every call, so changes to the returned list do not affect the form.
      get {
        System.Collections.Generic.List<ValidatorBase> ValidatorsList = new List<ValidatorBase>();
        // ReSharper disable once ForCanBeConvertedToForeach
        foreach (Control Control in Controls) { ScanValidators(ValidatorsList, Control); }
        return ValidatorsList;
      }
    }

    /// <summary>
    /// Indicates, if the underlying Dialog/WindowsForm currently displays a Glass background
    /// </summary>
    /// <value>
    /// Read only flag
    /// </value>
    [Browsable(false)]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    public new bool EnableGlass {
      // Read-only here so the designer cannot serialize it. The constructor sets the base value
      // from Defaults.
      get { return base.EnableGlass; }
    }

    // this line is needed, due to bug in visual studio Winforms designer, that does not use base.TopLevelCornerSize property for autoscaling of inherited forms
    [Browsable(false)]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    public new int TopLeftCornerSize {
      get { return base.TopLeftCornerSize; }
    }

    // this line is needed, due to bug in visual studio Winforms designer, that does not use base.TopLevelCornerSize property for autoscaling of inherited forms
    [Browsable(false)]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    public new int TopRightCornerSize {
      get { return base.TopRightCornerSize; }
    }

    // this line is needed, due to bug in visual studio Winforms designer, that does not use base.TopLevelCornerSize property for autoscaling of inherited forms
    [Browsable(false)]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    public new int BottomLeftCornerSize {
      get { return base.BottomLeftCornerSize; }
    }

    // this line is needed, due to bug in visual studio Winforms designer, that does not use base.TopLevelCornerSize property for autoscaling of inherited forms
    [Browsable(false)]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    public new int BottomRightCornerSize {
      get { return base.BottomRightCornerSize; }
    }

    [Browsable(false)]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    public List<Command> Commands {
      get {
        // ReSharper disable once ConvertIfStatementToNullCoalescingExpression
        if (_commands == null) _commands = new List<Command>();
        return _commands;
      }
      set {
        _commands = value;
      }
    }

    /// <summary>
    /// Collects up to three validators per control, depth first, in control order.
    /// </summary>
    private void ScanValidators(List<ValidatorBase> VldList, Control Contrl) {

      var ThisValidator = vlValidator.GetValidator1(Contrl);
      if (ThisValidator != null) { VldList.Add(ThisValidator); }

      ThisValidator = vlValidator.GetValidator2(Contrl);
      if (ThisValidator != null) { VldList.Add(ThisValidator); }

      ThisValidator = vlValidator.GetValidator3(Contrl);
      if (ThisValidator != null) { VldList.Add(ThisValidator); }

      // ReSharper disable once ForCanBeConvertedToForeach
      foreach (Control subControl in Contrl.Controls) {
        ScanValidators(VldList, subControl);
      }

    }

    /// <summary>
    /// Converts the localizable properties of the form and its childs into a string and returns it to the caller.
    /// This would be the point, where JSON or XML or any other serialization technique is being used to produce a string version of the localizable properties
    /// </summary>
    /// <returns>Serilalized properties</returns>
    public virtual string SaveState() { return FormExtension.SaveWinFormState(this); }

    /// <summary>
    /// Gets a string with serialized localizable properties to this particular form and all the child controls an sets them back to their original
    /// </summary>
    /// <param name="OldState">String of properties serialized earlier</param>
    public virtual void LoadState(string OldState) {
      FormExtension.LoadWinFormState(this, OldState);
    }

    /// <summary>
    /// A more complex version of form localization, using a ILRSx object and both namespaces
    /// </summary>
    public virtual void Localize(ILRS Lrs) {
      // The title is localized only for LRSOption.Form or Both. The key is the type's namespace
      // and the form's Name, with the current Text passed as the third argument.
      if (LRSable == LRSOption.Form || LRSable == LRSOption.Both) Text = Lrs[GetType().Namespace, Name, Text];
    }

    /// <summary>
    /// This method is needed by the ILocalizable interface to perform a potential re-initializing of localized properties,
    /// when the Lrs objects indicates, that localization cache has been reloaded
    /// </summary>
    public virtual object GetOldLocalizer() { return null; }

    #region IVisitable

    /// <summary>
    /// Standard visitor pattern
    /// </summary>
    /// <param name="Visitor">The Visitor</param>
    public virtual void Accept(IVisitor Visitor) {
      // Visit order is the form, then its components, then child controls, then validators.
      Visitor.GetVisitorForType<FormC>().Visit(this);
      Visitor.GetVisitorForType<SuperValidator>().Visit(vlValidator);
      Visitor.GetVisitorForType<ErrorProvider>().Visit(epProvider);
      Visitor.GetVisitorForType<Highlighter>().Visit(hlRed);
      Visitor.GetVisitorForType<HelpProvider>().Visit(helpProvider1);
      // ReSharper disable once ForCanBeConvertedToForeach
      foreach (Control C in Controls) {
        // Skips types directly in the DotNetBar validator namespace whose type name is exactly one
        // character long.
        if ((C.GetType().FullName.StartsWith("DevComponents.DotNetBar.Validator.") && C.GetType().FullName.Length == "DevComponents.DotNetBar.Validator.".Length + 1)) {
          // skip DevComponents.DotNetBar.Validator.xxxxxxx
        }
        else if (C is VScrollBarAdv || C is DevComponents.DotNetBar.ScrollBar.HScrollBarAdv || C.GetType().Name == "Control") {
          // skip these as well
        }
        else {
          var V = C as IVisitable;
          if (V == null) {
            // Children that are not IVisitable are visited as plain controls. IVisitable children
            // handle their own recursion.
            Visitor.GetVisitorForType<Control>().Visit(C);
          }
          else {
            V.Accept(Visitor);
          }
        }
      }

      // ReSharper disable once ForCanBeConvertedToForeach
      foreach (ValidatorBase P in Validators) {
        // Validators rescans the whole control tree on each access, so the validator list reflects
        // the controls present at the time of this call.
        var V = P as IVisitable;
        if (V != null) { V.Accept(Visitor); } else { Visitor.GetVisitorForType<ValidatorBase>().Visit(P); }
      }

    }

    #endregion

    #region PrivateFields

    private bool _initialized;
    private HelpSettings helpSettings;
    private List<Command> _commands;
    private TrackTooltipVisitor _trv;
    private UnTrackTooltipVisitor _tru;
    private eFormType _formtype = eFormType.undefined;
    protected AlleVia.Common.Persistence.ISettingsManager userSettings;
    private string projectNamespace;

    #endregion
    #region Initialization

    public FormC() {
      if (!DesignMode)
        Defaults.Stalker?.MethodStartVerbose(string.Empty, GetType().Name + ".ctor");

      InitializeComponent();
      _initialized = false;

      LRSable = LRSOption.Controls;
      hlRed.ContainerControl = this;

      HelpNavigator = HelpNavigator.Topic;

      #region set defaults
      AutoScaleDimensions = Defaults.AutoscaleDimensions;
      AutoScaleMode = Defaults.Autoscale;

      // StyleManager settings are process-wide. They are assigned only when they differ, so
      // constructing another form does not reapply them.
      if (StyleManager.Style != Defaults.DotNetBar_ManagerStyle) StyleManager.Style = Defaults.DotNetBar_ManagerStyle;
      if (StyleManager.ColorTint != Defaults.DotNetBar_ManagerColor) StyleManager.ColorTint = Defaults.DotNetBar_ManagerColor;
      hlRed.FocusHighlightColor = Defaults.DotNetBar_HighLighter_HighlightColor;
      // Only the font name is replaced. Size, style, unit and charset are kept.
      if (Font.Name != Defaults.Style_FormFontName) Font = new Font(Defaults.Style_FormFontName, Font.Size, Font.Style, Font.Unit, Font.GdiCharSet, Font.GdiVerticalFont);
      base.EnableGlass = Defaults.DotNetBar_GlassEnable;
      base.BottomLeftCornerSize = Defaults.FormBorderRadius;
      base.BottomRightCornerSize = Defaults.FormBorderRadius;
      base.TopLeftCornerSize = Defaults.FormBorderRadius;
      base.TopRightCornerSize = Defaults.FormBorderRadius;
      Padding = new Padding(0, 0, 0, 3);
      #endregion
    }

    protected void Initialize(ILRSx Lrs, Persistence.ISettingsManager UserSettings, HelpSettings HelpSettings) {
      // Requires real runtime services. Lrs and UserSettings must not be null.
      if (DesignMode) { throw new InvalidOperationException("Cannot be called in design mode."); }
      if (Lrs == null) { throw new ArgumentNullException(nameof(Lrs)); }
      if (UserSettings == null) { throw new ArgumentNullException(nameof(UserSettings)); }

      // With the hook enabled, open popups are closed whenever the form loses activation.
      if (Defaults.UseHook) Deactivate += (s, e) => { PopupManager.CloseAllPopups(); };

      this.Lrs = Lrs;
      this.userSettings = UserSettings;

      DialogResult = DialogResult.Cancel; // this is needed, because default constructor resets the return value (important for Escape key aborts)
      if (HelpSettings != null) {
        if (!string.IsNullOrWhiteSpace(HelpSettings.Keyword)) HelpKeyword = HelpSettings.Keyword;
        if (HelpSettings.ProjectNamespace != null) HelpNamespace = HelpSettings.ProjectNamespace;
      }
      this.helpSettings = HelpSettings;
      projectNamespace = HelpSettings?.ProjectNamespace;

      // Tooltips provided via command management
      _trv = new TrackTooltipVisitor(this);
      _tru = new UnTrackTooltipVisitor(this);
      // Must run after _trv and _tru exist. It walks the whole control tree and hooks
      // ControlAdded/ControlRemoved, so children added later are tracked too.
      TrackControlChildsTooltips(this, new ControlEventArgs(this));



      // Unsubscribed again in Closing, so the Lrs object no longer references this form after it
      // closes.
      Lrs.LanguageChanged += ReLocalize;
      Load += (s, e) => { SetHelpNamespace(); };


      // Load handlers run in subscription order, so the help namespace is set before the saved
      // window state is restored.
      Load += (s, e) => { if (userSettings != null) this.LoadFormState(userSettings); };

      Closing += (s, e) => {
        if (userSettings != null) {
          userSettings.PropertyChanged -= HelpSettingsChanged;
          this.SaveFormState(userSettings);
        }
        Lrs.LanguageChanged -= ReLocalize;
      };

      // sets all necessary properties, that depend on the form type
      FormType = FormType;

      Localize(Lrs);

      SetHelpNamespace();

      _initialized = true; // if we made it up to here, we are basically done
      // Subscribed last, so a settings change cannot trigger SetHelpNamespace before
      // initialization has finished.
      if (userSettings != null) userSettings.PropertyChanged += HelpSettingsChanged;
    }

    private void HelpSettingsChanged(object sender, PropertyChangedEventArgs e) { if (e.PropertyName == "UseLocalHelp") SetHelpNamespace(); }

    /// <summary>
    /// A virtual function to evaluate the Form state, since DesignMode property is not available assigning/accessing
    /// derived types in constructors.
    /// </summary>
    /// <returns>Returns false, when Initialize is not called - or initialization did not complete</returns>
    public virtual bool IsInitialized() { return _initialized; }
    #endregion

    #region AutoScale

    [Browsable(false)]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    [DefaultValue(AutoScaleMode.Dpi)]
    public new AutoScaleMode AutoScaleMode {
      get { return base.AutoScaleMode; }
      // The assigned value is ignored and Defaults.Autoscale is always applied, so
      // designer-serialized assignments in derived forms cannot change the scaling mode.
      set { base.AutoScaleMode = Defaults.Autoscale; }
    }


    [Browsable(false)]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public new SizeF AutoScaleDimensions {
      get { return base.AutoScaleDimensions; }
      // Same as AutoScaleMode: any assigned value is replaced by Defaults.AutoscaleDimensions.
      set { base.AutoScaleDimensions = Defaults.AutoscaleDimensions; }
    }

    [Browsable(false)]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public SizeF CurrentScaleFactor = new SizeF(1, 1);

    protected override void ScaleControl(SizeF factor, BoundsSpecified specified) {
      base.ScaleControl(factor, specified);
      // Records the factor after every scaling pass, so later code can read the cumulative scale
      // applied to this form.
      CurrentScaleFactor = AutoScaleFactor;
    }
    #endregion

    #region ContextHelp

    [DefaultValue("")]
    [Category("Help")]
    [Description("One of the few possible values, that represents the base of a helpfile name. (Isometric, Piping, ...)")]
    public string HelpNamespace {
      get { return helpProvider1.HelpNamespace; }
      set { helpProvider1.HelpNamespace = value; }
    }

    [DefaultValue("")]
    [Category("Help")]
    [Description("Help topic, including .htm")]
    public string HelpKeyword {
      get { return helpProvider1.GetHelpKeyword(this); }
      set { helpProvider1.SetHelpKeyword(this, value); }
    }

    [DefaultValue(HelpNavigator.Topic)]
    [Category("Help")]
    [Description("Help navigation type")]
    public HelpNavigator HelpNavigator {
      get { return helpProvider1.GetHelpNavigator(this); }
      set { helpProvider1.SetHelpNavigator(this, value); }
    }

    /// <summary>
    /// Borderless forms skip the base painting entirely.
    /// </summary>
    protected override void OnPaint(PaintEventArgs e) { if (FormBorderStyle != FormBorderStyle.None) base.OnPaint(e); }
    #endregion

    #region Help NameSpace - Logic, T42898

    // HTML local Help for default forms
    // should work like this:
    // when UserSettings provides a UseLocalHelp with value "true", always use the local help files
    // when UserSettings provides UseLocalHelp with value "false" always online help
    // when no UserSettings value is present always use DefaultHelpSettings.UseLocalHelp
    // this value should be public and accessible, so that local config files could modify it
    private void SetHelpNamespace() {
      if (helpSettings == null) return;
      try {
        bool UseLocalHelp = true;
        string UserSetting = userSettings?["UseLocalHelp"];
        if (string.IsNullOrWhiteSpace(UserSetting)) {
          UseLocalHelp = !helpSettings.UseLocalHelp;
        }
        else if (UserSetting?.ToLower() == "true") {
          UseLocalHelp = false;
        }
        if (UseLocalHelp) {
          helpProvider1.HelpNamespace = helpSettings.ProviderNamespaceOnline;
        }
        else {
          helpProvider1.HelpNamespace = helpSettings.ProviderNamespaceOffline;
        }
        SetHelpKeyword(this, HelpKeyword);
      }
      catch (IOException e) {
        Defaults.Stalker?.AssertFail("Namespace set failure", e);
      }
    }
    public void SetHelpKeyword(Control C, string KW) {
      // Adds the prefix only once. A keyword that already starts with "HTML" is kept, so repeated
      // calls from Load or a settings change do not nest it. With projectNamespace "Piping" and KW
      // "Main.htm" the keyword becomes "HTML/Piping/Piping_Main.htm".
      if (helpProvider1.GetHelpKeyword(C)?.StartsWith("HTML") != true) {
        helpProvider1.SetHelpKeyword(C, $"HTML/{projectNamespace}/{projectNamespace}_{KW}");
      }
    }
    #endregion

    [Category("Appearance")]
    [DefaultValue(eFormType.undefined)]
    [Description("Type of the form window - several other properties are controlled with this single setting")]
    public eFormType FormType {
      get { return _formtype; }
      set {
        _formtype = value;
        switch (_formtype) {
          case eFormType.MainForm:
            ControlBox = true;
            FormBorderStyle = FormBorderStyle.Sizable;
            HelpButton = false;
            // Maximizing is allowed only when MaximumSize is 0,0, that is, when no maximum size is
            // set. Size components are never negative, so the sum is zero only then.
            MaximizeBox = (MaximumSize.Height + MaximumSize.Width) == 0;
            MinimizeBox = true;
            ShowIcon = true;
            ShowInTaskbar = true;

            break;

          case eFormType.ToolForm:
            // should be able to handle a standard Dialog as well, but with a different title bar height - but still removes the form icon
            ControlBox = true;
            FormBorderStyle = FormBorderStyle.FixedToolWindow;
            HelpButton = false;
            MaximizeBox = false;
            MinimizeBox = true;
            ShowIcon = false;
            ShowInTaskbar = true;

            break;

          case eFormType.ToolFormResizable:
            ControlBox = true;
            FormBorderStyle = FormBorderStyle.SizableToolWindow;
            HelpButton = false;
            // Same rule as MainForm: maximize only without a maximum size.
            MaximizeBox = (MaximumSize.Height + MaximumSize.Width) == 0;
            MinimizeBox = true;
            ShowIcon = false;
            ShowInTaskbar = true;
            break;
        }
      }
    }

    /// <summary>
    /// Written on the UI thread inside Invoke and read back on the calling thread. Volatile makes
    /// the read see that write.
    /// </summary>
    private volatile IntPtr _hndl = IntPtr.Zero;
    IntPtr IWin32Window.Handle {
      get {
        if (InvokeRequired) {
          // Invoke blocks until the UI thread has read Handle, so a worker thread gets the real
          // window handle without touching the control across threads.
          Invoke(new Action(() => { _hndl = Handle; }));
          return _hndl;
        }
        else {
          return Handle;
        }
      }
    }

    private void TrackControlChildsTooltips(object sender, ControlEventArgs eaC) {
      if (eaC.Control is IVisitable) ((IVisitable)eaC.Control).Accept(_trv);
    }

    private void UnTrackControlChildsTooltips(object sender, ControlEventArgs eaC) {
      if (eaC.Control is IVisitable) ((IVisitable)eaC.Control).Accept(_tru);
    }

    private void ChildTooltipChange(object sender, EventArgs e) {
      var _c = sender as System.ComponentModel.IComponent;
      if (_c is IWithToolTip) {
        var S = ((IWithToolTip)_c).ToolTipC;
        // Empty or whitespace text removes the tooltip and hides one that is currently shown.
        if (string.IsNullOrWhiteSpace(S)) {
          ttToolTip.SetSuperTooltip(_c, null);
          ttToolTip.HideTooltip();
        }
        else {
          ttToolTip.SetSuperTooltip(_c, new SuperTooltipInfo("", Lrs["AlleVia.Common.UserInterfaces", "HLP", "Press F1 for more information"], S, null, null, eTooltipColor.Yellow));
        }
      }
    }

    protected override void OnMouseMove(MouseEventArgs e) {
      base.OnMouseMove(e);
      var AccessibleChild = GetChildAtPoint(e.Location) as IWithToolTip;
      if (AccessibleChild != null) {
        // Shows the tooltip only when none is visible, so moving the mouse over the same child
        // does not restart it.
        if (!string.IsNullOrWhiteSpace(AccessibleChild.ToolTipC) && ((Control)AccessibleChild).Visible && (!ttToolTip.IsTooltipVisible)) {
          ttToolTip.CheckTooltipPosition = false;
          ttToolTip.PositionBelowControl = false;
          ttToolTip.ShowTooltip(AccessibleChild as Control);
        }
      }
      else if (ttToolTip.IsTooltipVisible) {
        ttToolTip.HideTooltip();
      }
    }

    #region Localizable
    /// <summary>
    /// Indicate, if the described GUI control has any localizable content
    /// </summary>
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
    [Description("Indicates, how the object should or shouldnot be localized")]
    [Category("Behavior")]
    [DefaultValue(LRSOption.Controls)]
    public LRSOption LRSable { get; set; }

    /// <summary>
    /// Re-localizes all controls with localizable content
    /// </summary>
    public void ReLocalize(object Sender, EventArgs E) {
      // Marshals to the UI thread asynchronously. The caller returns before the form is
      // relocalized.
      if (InvokeRequired) { BeginInvoke(new Action(() => ReLocalize(Sender, E))); return; }
      Localize(Lrs);
    }

    #endregion

    /// <summary>
    /// Fires the first menu item or command whose shortcut matches the pressed key. Once a match is
    /// found, all later matches are ignored.
    /// </summary>
    protected class KeyDownHookVisitor : IVisitor, IVisitor<ToolStripMenuItemC>, IVisitor<object>, IVisitor<CommandC> {
      private bool _handeled;
      private eShortcut _key;
      public KeyDownHookVisitor(Keys Key) { _key = (eShortcut)Key; }

      public IVisitor<Q> GetVisitorForType<Q>() where Q : class {
        if (typeof(Q).IsAssignableFrom(typeof(ToolStripMenuItemC))) return this as IVisitor<Q>;
        if (typeof(Q).IsAssignableFrom(typeof(CommandC))) return this as IVisitor<Q>;
        // Any other type falls through to the no-op object visitor.
        return this;
      }

      void IVisitor<ToolStripMenuItemC>.Visit(ToolStripMenuItemC Visitable) {
        if (!_handeled && ((BaseItem)Visitable).Shortcuts.Contains(_key)) {
          // Set before raising the click, so further visits in the same traversal do nothing.
          _handeled = true;
          ((BaseItem)Visitable).RaiseClick();
        }
      }

      void IVisitor<CommandC>.Visit(CommandC Visitable) {
        if (!_handeled) {
          if (Visitable.Shortcut == _key) {
            _handeled = true;
            Visitable.Execute();
          }
        }
      }

      void IVisitor<object>.Visit(object Visitable) { }
    }

  }
}
