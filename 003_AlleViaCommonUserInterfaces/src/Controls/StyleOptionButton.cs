/*
 * Offers a drop-down of theme choices that switch StyleManager between preset Office styles or a
 * color-tinted style, and stores the choice as user settings. Initialize must run first. It stores
 * the localization and settings providers, sets the caption, restores the saved theme, and then
 * rebuilds the sub-items. Each click handler sets tint and style on StyleManager and then calls
 * SaveStyleOptions, which writes three settings and copies the values into Defaults.
 * LoadStyleOptions reads those settings back, or uses Defaults when nothing has been saved.
 */
using System.ComponentModel;
using System.Drawing;
using DevComponents.DotNetBar;

namespace AlleVia.Common.UserInterfaces.Controls
{

    /// <summary>
    /// Style option button control
    /// </summary>
    [ToolboxItem(true)]
    [Description("Option button for form style definition")]
    public sealed class StyleOptionButton : ButtonItemC, IVisitable, IInitializable
    {
        #region Constants
        /// <summary>
        /// Setting keys for the theme. APP_THEME_COLOR_EMPTY also acts as the marker that a theme
        /// was ever saved, which LoadStyleOptions checks before reading the other two.
        /// </summary>
        private const string APP_THEME = "AppTheme";
        private const string APP_THEME_COLOR = "AppThemeColor";
        private const string APP_THEME_COLOR_EMPTY = "AppThemeColorEmpty";
        #endregion

        #region Private Fields
        /// <summary>
        /// Both fields are null until Initialize runs; InitializeMe, SaveStyleOptions and
        /// LoadStyleOptions dereference them.
        /// </summary>
        private ILRS _lrs;
        private ISettings _settings;
        #endregion

        #region Private event methods
        private void buttonStyleOffice2016_Click(object sender, System.EventArgs e)
        {
            // The tint is cleared before a preset style is applied, so a color picked earlier does
            // not carry over and SaveStyleOptions writes the "EMPTY" marker.
            StyleManager.ColorTint = Color.Empty;
            StyleManager.Style = eStyle.Office2016;
            SaveStyleOptions();
        }

        private void buttonStyleOffice2013_Click(object sender, System.EventArgs e)
        {
            StyleManager.ColorTint = Color.Empty;
            StyleManager.Style = eStyle.Office2013;
            SaveStyleOptions();
        }

        private void buttonStyleOffice2010Black_Click(object sender, System.EventArgs e)
        {
            StyleManager.ColorTint = Color.Empty;
            StyleManager.Style = eStyle.Office2010Black;
            SaveStyleOptions();
        }

        private void buttonStyleOffice2010Blue_Click(object sender, System.EventArgs e)
        {
            StyleManager.ColorTint = Color.Empty;
            StyleManager.Style = eStyle.Office2010Blue;
            SaveStyleOptions();
        }

        private void buttonStyleOffice2010Silver_Click(object sender, System.EventArgs e)
        {
            StyleManager.ColorTint = Color.Empty;
            StyleManager.Style = eStyle.Office2010Silver;
            SaveStyleOptions();
        }

        /// <summary>
        /// The picker always uses Office2010Black as the base style and applies the picked color as
        /// the tint on top of it.
        /// </summary>
        private void colorPicker_SelectedColorChanged(object sender, System.EventArgs e)
        {
            // The cast holds because this handler is attached only to the ColorPickerDropDown
            // built in AddButtonStyleOption.
            var cp = (ColorPickerDropDown)sender;
            StyleManager.Style = eStyle.Office2010Black;
            StyleManager.ColorTint = cp.SelectedColor;
            SaveStyleOptions();
        }
        #endregion

        #region Initialization
        /// <summary>
        /// Initialize control
        /// </summary>
        /// <param name="Settings">Settings provider</param>
        /// <param name="Lrs">Localization provider</param>
        public void Initialize(ISettings Settings, ILRS Lrs = null)
        {
            // A null Lrs falls back to the shared LRS singleton, so _lrs is set after every call.
            if (Lrs == null)
                _lrs = Singleton<LRS>.Instance;
            else
                _lrs = Lrs;
            _settings = Settings;

            // Resource registration needs an LRS instance, so an ILRS that is not an LRS is
            // replaced by the singleton for this step only.
            var assembly = _lrs as LRS ?? Singleton<LRS>.Instance;
            Utilities.AddUserInterfacesResourceProvider(assembly);

            // The order matters: InitializeMe reads _lrs and _settings, so both must be assigned
            // first. SubItems is cleared before the buttons are added, so calling Initialize again
            // does not duplicate them.
            InitializeMe();
            SubItems.Clear();
            AddButtonStyleOption();
        }

        private void InitializeMe()
        {
            AutoCollapseOnClick = true;
            ButtonStyle = eButtonStyle.Default;
            ItemAlignment = eItemAlignment.Far;
            Text = _lrs["AlleVia.Common.UserInterfaces", "rboThemes", "Themes"];
            LoadStyleOptions();
        }

        private void SaveStyleOptions()
        {
            // Nothing is written in the designer, where Initialize may not have supplied settings.
            if (DesignMode)
                return;
            // The tint is stored as signed ARGB text; for example, opaque red 0xFFFF0000 becomes
            // "-65536". Color.Empty also gives 0, the same as transparent black, which is why a
            // separate marker records emptiness.
            _settings.SetUserSetting(APP_THEME_COLOR, StyleManager.ColorTint.ToArgb().ToString());
            _settings.SetUserSetting(APP_THEME_COLOR_EMPTY, StyleManager.ColorTint.IsEmpty ? "EMPTY" : "COLOR");
            // The style is stored as its numeric enum value.
            _settings.SetUserSetting(APP_THEME, ((int)StyleManager.Style).ToString());

            // Copying the values into Defaults means code that reads Defaults sees the theme just
            // chosen.
            Defaults.DotNetBar_ManagerColor = DevComponents.DotNetBar.StyleManager.ColorTint;
            Defaults.DotNetBar_ManagerStyle = StyleManager.Style;
        }

        private void LoadStyleOptions()
        {
            try
            {
                // A missing marker means nothing was saved yet, so the Defaults values are applied
                // instead of parsing settings.
                if (_settings.GetUserSetting(APP_THEME_COLOR_EMPTY, null) == null) // Is not initialized
                {
                    StyleManager.ColorTint = Defaults.DotNetBar_ManagerColor;
                    StyleManager.Style = Defaults.DotNetBar_ManagerStyle;
                }
                else
                {
                    // Any marker other than "EMPTY" makes the tint parse from APP_THEME_COLOR; for
                    // example, "COLOR" with "-65536" restores opaque red.
                    StyleManager.ColorTint = _settings.GetUserSetting(APP_THEME_COLOR_EMPTY, "EMPTY")
                        != "EMPTY"
                        ? Color.FromArgb(int.Parse(_settings.GetUserSetting(APP_THEME_COLOR, null)))
                        : Color.Empty;
                    // A missing or non-numeric style makes int.Parse throw. The tint assigned just
                    // before it stays in place, and Defaults is left unchanged.
                    StyleManager.Style = (eStyle)int.Parse(_settings.GetUserSetting(APP_THEME, null));
                    Defaults.DotNetBar_ManagerColor = DevComponents.DotNetBar.StyleManager.ColorTint;
                    Defaults.DotNetBar_ManagerStyle = StyleManager.Style;
                }
            }
            catch { }
        }

        /// <summary>
        /// Add a button with style options
        /// </summary>
        private void AddButtonStyleOption()
        {
            // Builds the five preset buttons and then the color picker in display order; each
            // entry pairs a localized caption with its handler.
            var bni = new ButtonItemC
            {
                Name = "btnThemeOffice2016",
                Text = _lrs["AlleVia.Common.UserInterfaces", "rboOffice2016", "Office 2016"]
            };
            bni.Click += buttonStyleOffice2016_Click;
            SubItems.Add(bni);

            bni = new ButtonItemC
            {
                Name = "btnThemeOffice2013",
                Text = _lrs["AlleVia.Common.UserInterfaces", "rboOffice2013", "Office 2013"]
            };
            bni.Click += buttonStyleOffice2013_Click;
            SubItems.Add(bni);

            bni = new ButtonItemC
            {
                Name = "btnThemeOffice2010Black",
                Text = _lrs["AlleVia.Common.UserInterfaces", "rboOffice2010Black", "Black"]
            };
            bni.Click += buttonStyleOffice2010Black_Click;
            SubItems.Add(bni);

            bni = new ButtonItemC
            {
                Name = "btnThemeOffice2010Blue",
                Text = _lrs["AlleVia.Common.UserInterfaces", "rboOffice2010Blue", "Blue"]
            };
            bni.Click += buttonStyleOffice2010Blue_Click;
            SubItems.Add(bni);

            bni = new ButtonItemC
            {
                Name = "btnThemeOffice2010Silver",
                Text = _lrs["AlleVia.Common.UserInterfaces", "rboOffice2010Silver", "Silver"]
            };
            bni.Click += buttonStyleOffice2010Silver_Click;
            SubItems.Add(bni);

            // Turning off the extra-colors section limits the picker to colors that raise
            // SelectedColorChanged directly.
            var colorPicker = new ColorPickerDropDown();
            /* Hide more colors section (requires Ok/Cancel handling) */
            colorPicker.DisplayMoreColors = false;

            colorPicker.Name = "btnThemeColor";
            colorPicker.Text = _lrs["AlleVia.Common.UserInterfaces", "rboColor", "Color"];
            colorPicker.SelectedColorChanged += colorPicker_SelectedColorChanged;
            SubItems.Add(colorPicker);
        }
        #endregion

        /// <summary>
        /// Accept a visitor
        /// </summary>
        /// <param name="Visitor">The visitor</param>
        public override void Accept(IVisitor Visitor)
        {
            // Only this button is visited; its sub-items are not passed to the visitor.
            Visitor.GetVisitorForType<StyleOptionButton>().Visit(this);
        }

        /// <summary>
        /// If control has been initialized this property will return true
        /// </summary>
        /// <returns>True if this object is initialized, False if this object is not initialized</returns>
        public bool IsInitialized()
        {
            // Initialize always sets _lrs, so this becomes true only after Initialize was called
            // with a non-null Settings.
            return _lrs != null && _settings != null;
        }
    }
}
