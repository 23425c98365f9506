namespace AlleVia.Common.UserInterfaces.DotNetBar
{
    using System;
    using System.Linq;
    using System.Windows.Forms;
    using System.Drawing;
    using System.Collections.Generic;

    using DevComponents.DotNetBar;

    using AlleVia.Common;
    using AlleVia.Common.Messaging;
    using AlleVia.Common.UserInterfaces.Controls;
    using AlleVia.Common.UserInterfaces.DotNetBar;
    using AlleVia.Common.Persistence;
    using AlleVia.Common.UserInterfaces.Properties;

    /// <summary>
    /// Control that unifies language and theme options
    /// </summary>
    public class StyleOptionButton : ButtonItem
    {
        /// <summary>
        /// Item to contain all user interface languages available.
        /// </summary>
        private ButtonItem buttonLanguage = new ButtonItem { Name = "btnLanguage" };

        /// <summary>
        /// Item to change the way toolbar buttons show its text. Either icons only or with text as well.
        /// </summary>
        private ButtonItem buttonTxt = new ButtonItem { Name = "btnIcons" };

        /// <summary>
        /// Set of themes that can be applied to the user interface.
        /// </summary>
        private ButtonItem buttonTheme = new ButtonItem { Name = "btnTheme" };

        /// <summary>
        /// Button that switches "ElementHelp" true/false upon user gesture.
        /// </summary>
        HelpButtonC btnHelpSwitch = new HelpButtonC { Name="btnHelpSwitch"};

        /// <summary>
        /// Configure static values
        /// </summary>
        static StyleOptionButton()
        {
            // Runs once per process before the first instance, so menu texts resolve through these
            // localisation sources.
            Utilities.AttachToDotNetBarLocalizationEvent();
            Utilities.AddUserInterfacesResourceProvider(LRS.Instance);
        }

        /// <summary>
        /// Initializes a new instance of StyleOptionButton
        /// </summary>
        public StyleOptionButton()
            : base()
        {
        }

        /// <summary>
        /// The MainForm to which this set of options applies.
        /// </summary>
        private Form _myForm;

        /// <summary>
        /// Uses this StyleManager to store interface style options.
        /// </summary>
        private StyleManager _myStyle;

        /// <summary>
        /// List of language codes to be included in interface (in the form of "en-US", "de-DE", "es-MX").
        /// </summary>
        private IEnumerable<Language> _availableLangs;

        /// <summary>
        /// Changes the user interface language.
        /// </summary>
        /// <param name="sender">ButtonItem with a Language inside its Tag property.</param>
        private void buttonLngItem_Click(object sender, EventArgs e)
        {
            // The notice is shown on every click, before the sender is checked, because the
            // running interface keeps its current language.
            MSG.Info(Constants.LRS_NAMESPACE, "StyleOptions.LngChangeAfterRestart", null, "New language will be applied after application restart.");
            ButtonItem b = sender as ButtonItem;
            if (b != null && b.Tag != null && b.Tag is Language)
            {
                this.ChangeLanguage((Language)b.Tag);
                // Saves after marking so GetLanguage reads the newly checked item.
                this.SaveStyleOptions();
            }
        }

        /// <summary>
        /// Changes the way toolbar buttons show its text (or not).
        /// </summary>
        /// <param name="sender">ButtonItem checked/unchecked.</param>
        private void buttonTxt_Click(object sender, EventArgs e)
        {
            eButtonStyle currentButtonStyle = PanelToolbar.ToolbarButtonStyle;
            // Toggles between the two styles; any style other than ImageAndText switches to
            // ImageAndText.
            eButtonStyle newButtonStyle = currentButtonStyle == eButtonStyle.ImageAndText ? eButtonStyle.Default : eButtonStyle.ImageAndText;
            // Applies the new style to the toolbars among the main form's controls, so Initialize
            // must have run before the first click.
            PanelToolbar.ChangeBarButtonStyle(_myForm.Controls, newButtonStyle);
            ButtonItem b = sender as ButtonItem;
            if (b != null)
            {
                // The check mark follows the style actually applied rather than being flipped on
                // its own.
                b.Checked = newButtonStyle == eButtonStyle.ImageAndText;
            }

            this.SaveStyleOptions();
        }
        
        /// <summary>
        /// Sets the mainForm theme to Office 2016 style without colour tint. Then apply to controls.
        /// </summary>
        /// <param name="sender">ButtonItem clicked.</param>
        private void buttonStyleOffice2016_Click(object sender, EventArgs e)
        {
            // The tint is cleared before the style is set so the plain theme is not drawn with a
            // previously chosen colour.
            _myStyle.ManagerColorTint = Color.Empty;
            _myStyle.ManagerStyle = eStyle.Office2016;
            // Pushes the StyleManager change out to the open controls; without it the new theme
            // appears only on later repaint.
            OfficeStyleManager.NotifyStyleChanged();
            this.SaveStyleOptions();
        }

        /// <summary>
        /// Sets the mainForm theme to Office 2013 style without colour tint. Then apply to controls.
        /// </summary>
        /// <param name="sender">ButtonItem clicked.</param>
        private void buttonStyleOffice2013_Click(object sender, EventArgs e)
        {
            _myStyle.ManagerColorTint = Color.Empty;
            _myStyle.ManagerStyle = eStyle.Office2013;
            OfficeStyleManager.NotifyStyleChanged();
            this.SaveStyleOptions();
        }

        /// <summary>
        /// Sets the mainForm theme to Office 2010 Black style without colour tint. Then apply to controls.
        /// </summary>
        /// <param name="sender">ButtonItem clicked.</param>
        private void buttonStyleOffice2010Black_Click(object sender, EventArgs e)
        {
            _myStyle.ManagerColorTint = Color.Empty;
            _myStyle.ManagerStyle = eStyle.Office2010Black;
            OfficeStyleManager.NotifyStyleChanged();
            this.SaveStyleOptions();
        }

        /// <summary>
        /// Sets the mainForm theme to Office 2010 Blue style without colour tint. Then apply to controls.
        /// </summary>
        /// <param name="sender">ButtonItem clicked.</param>
        private void buttonStyleOffice2010Blue_Click(object sender, EventArgs e)
        {
            _myStyle.ManagerColorTint = Color.Empty;
            _myStyle.ManagerStyle = eStyle.Office2010Blue;
            OfficeStyleManager.NotifyStyleChanged();
            this.SaveStyleOptions();
        }

        /// <summary>
        /// Sets the mainForm theme to Office 2010 Silver style without colour tint. Then apply to controls.
        /// </summary>
        /// <param name="sender">ButtonItem clicked.</param>
        private void buttonStyleOffice2010Silver_Click(object sender, EventArgs e)
        {
            _myStyle.ManagerColorTint = Color.Empty;
            _myStyle.ManagerStyle = eStyle.Office2010Silver;
            OfficeStyleManager.NotifyStyleChanged();
            this.SaveStyleOptions();
        }

        /// <summary>
        /// Sets color theme based on system color selected.
        /// </summary>
        /// <param name="sender">The ColorPickerDropDown clicked to select a system color.</param>
        private void colorPicker_SelectedColorChanged(object sender, EventArgs e)
        {
            ColorPickerDropDown colorPicker = (ColorPickerDropDown)sender;
            // A colour tint is always applied over the Office 2010 Black base, whatever theme was
            // active before.
            _myStyle.ManagerStyle = eStyle.Office2010Black;
            _myStyle.ManagerColorTint = colorPicker.SelectedColor;
            OfficeStyleManager.NotifyStyleChanged();
            this.SaveStyleOptions();
        }

        /// <summary>
        /// Initializes this instace of StyleOptionButton with the MainForm and the StyleManager to which it applies.
        /// </summary>
        /// <param name="mainForm">MainForm that this control will apply to.</param>
        /// <param name="styleManager">StyleManager that this control will manage.</param>
        public void Initialize(Form mainForm, StyleManager styleManager, IEnumerable<Language> availableLanguages, ISettingsManager Settings=null)
        {
            // Form, style manager and language list must be stored before any menu items are
            // built, as the builders and handlers read them.
            _myForm = mainForm;
            _myStyle = styleManager;
            _availableLangs = availableLanguages;

            // Initialize main
            this.InitializeMe();

            //// Add buttons
            this.AddButtonLanguageOption();
            // Sub items appear in the order they are added: language, themes, labels, then help
            // mode.
            this.AddButtonStyleOption();
            this.AddButtonTextOption();
            // The help mode item is only added when a settings manager is given; otherwise it
            // stays out of the menu.
            if (Settings != null)
                this.AddHelpSwitchOption(Settings);
            // Load saved style options
            this.LoadStyleOptions();
        }

        /// <summary>
        /// Typical control initialization
        /// </summary>
        private void InitializeMe()
        {
            this.AutoCollapseOnClick = true;
            this.ButtonStyle = eButtonStyle.ImageAndText;
            this.Icon = Resources.Options_16;
            this.ItemAlignment = eItemAlignment.Far;
            this.Text = LRS.Instance[Constants.LRS_NAMESPACE, "rboOptions", "Options"];
        }

        /// <summary>
        /// Shows or hides each of the option groups.
        /// </summary>
        public void SetButtonsVisibility(bool showLanguage, bool showLabels, bool showThemes, bool showHelpMode)
        {
            // Only hides items; handlers stay attached and saving still includes the language and
            // theme.
            this.buttonLanguage.Visible = showLanguage;
            this.buttonTxt.Visible = showLabels;
            this.buttonTheme.Visible = showThemes;
            this.btnHelpSwitch.Visible = showHelpMode;
        }

        /// <summary>
        /// Persists user interface style options (for parent form only).
        /// </summary>
        protected void SaveStyleOptions()
        {
            // Saves the theme from the StyleManager together with the language currently checked
            // in the menu.
            OptionsManager.SaveStyleOptions(_myStyle, this.GetLanguage());
        }

        /// <summary>
        /// Returns user interface style options and applies them.
        /// </summary>
        protected void LoadStyleOptions()
        {
            Language selectedLanguage;
            // Restores the saved theme, tint and toolbar button style and hands back the saved
            // language; the language only marks the menu choice here, since a new language applies
            // after restart.
            OptionsManager.LoadStyleOptions(_myStyle, _myForm.Controls, out selectedLanguage);
            // The labels check box is re-synced from the shared toolbar style after loading,
            // overriding the unconditional true set when the item was built.
            this.buttonTxt.Checked = PanelToolbar.ToolbarButtonStyle == eButtonStyle.ImageAndText;
            // A saved Default language leaves every language item unchecked, so a later save also
            // writes Default.
            this.ChangeLanguage(selectedLanguage);
        }

        /// <summary>
        /// Makes the language options buttons and adds all them to the parent ButtonItem
        /// </summary>
        private void AddButtonLanguageOption()
        {
            //// Add Language buttons
            if (!(_availableLangs != null && _availableLangs.Any()))
            {
                // With no languages to offer the language group is never added to the menu, and
                // GetLanguage then returns Default.
                return;
            }
            
            buttonLanguage.Text = LRS.Instance[Constants.LRS_NAMESPACE, "StyleOptions.lblLanguage", "Language"];
            // Items follow the order of the Language enum, not the order of the supplied list.
            foreach (Language lng in Enum.GetValues(typeof(Language)))
            {
                // Default is left out because it stands for no explicit choice.
                if (lng != Language.Default && _availableLangs != null && _availableLangs.Any(item => item == lng))
                {
                    ButtonItem b = new ButtonItem
                    {
                        Name = "btnLng" + lng.ToString(),
                        Text = LRS.Instance.GetEnum(Constants.LRS_ENUM_NAMESPACE, lng),
                        OptionGroup = "lang",
                        Tag = lng
                    };
                    b.Click += this.buttonLngItem_Click;
                    buttonLanguage.SubItems.Add(b);
                }
            }
            
            this.SubItems.Add(buttonLanguage);
        }

        /// <summary>
        /// Adds the change toolbar mode (icons or icons with text) button to the parent button
        /// </summary>
        private void AddButtonTextOption()
        {
            this.buttonTxt.OptionGroup = "icons";
            // Checked here as a starting state; LoadStyleOptions sets the real value afterwards.
            this.buttonTxt.Checked = true;
            
            this.buttonTxt.Text = LRS.Instance[Constants.LRS_NAMESPACE, "rboBtnTexts", "#Labels"];
            this.buttonTxt.Click += this.buttonTxt_Click;

            this.SubItems.Add(this.buttonTxt);
        }

        private void AddHelpSwitchOption(ISettingsManager Settings)
        {
            // Added to the menu before being initialised with the localisation source and
            // settings.
            this.SubItems.Add(this.btnHelpSwitch);
            btnHelpSwitch.Initialize(LRS.Instance, Settings);
        }

        /// <summary>
        /// Makes the themes options and adda all them to the parent ButtonItem.
        /// </summary>
        private void AddButtonStyleOption()
        {
            this.buttonTheme.Text = LRS.Instance[Constants.LRS_NAMESPACE, "rboThemes", "#Themes"];

            // Office 2016 version
            ButtonItem buttonThemeItem;
            buttonThemeItem = new ButtonItem { Name = "btnThemeOffice2016" };
            buttonThemeItem.Text = LRS.Instance[Constants.LRS_NAMESPACE, "rboOffice2016", "#Office 2016"];
            buttonThemeItem.Click += this.buttonStyleOffice2016_Click;
            this.buttonTheme.SubItems.Add(buttonThemeItem);

            // Office 2013 version
            buttonThemeItem = new ButtonItem { Name = "btnThemeOffice2013" };
            buttonThemeItem.Text = LRS.Instance[Constants.LRS_NAMESPACE, "rboOffice2013", "#Office 2013"];
            buttonThemeItem.Click += this.buttonStyleOffice2013_Click;
            this.buttonTheme.SubItems.Add(buttonThemeItem);

            // Office 2010 Black version
            buttonThemeItem = new ButtonItem { Name = "btnThemeOffice2010Black" };
            buttonThemeItem.Text = LRS.Instance[Constants.LRS_NAMESPACE, "rboOffice2010Black", "#Office 2010 Black"];
            buttonThemeItem.Click += this.buttonStyleOffice2010Black_Click;
            this.buttonTheme.SubItems.Add(buttonThemeItem);

            // Office 2010 Blue version
            buttonThemeItem = new ButtonItem { Name = "btnThemeOffice2010Blue" };
            buttonThemeItem.Text = LRS.Instance[Constants.LRS_NAMESPACE, "rboOffice2010Blue", "#Office 2010 Blue"];
            buttonThemeItem.Click += this.buttonStyleOffice2010Blue_Click;
            this.buttonTheme.SubItems.Add(buttonThemeItem);

            // Office 2010 Silver version
            buttonThemeItem = new ButtonItem { Name = "btnThemeOffice2010Silver" };
            buttonThemeItem.Text = LRS.Instance[Constants.LRS_NAMESPACE, "rboOffice2010Silver", "#Office 2010 Silver"];
            buttonThemeItem.Click += this.buttonStyleOffice2010Silver_Click;
            this.buttonTheme.SubItems.Add(buttonThemeItem);

            // Custom Color theme version
            ColorPickerDropDown item = new ColorPickerDropDown();
            // Limits the picker to its drop-down colours, without the extended colour dialog.
            item.DisplayMoreColors = false;
            item.Name = "btnThemeColor";
            item.Text = LRS.Instance[Constants.LRS_NAMESPACE, "rboColor", "#Colour"];
            item.SelectedColorChanged += this.colorPicker_SelectedColorChanged;
            this.buttonTheme.SubItems.Add(item);

            // Add parent
            this.SubItems.Add(this.buttonTheme);
        }
        
        /// <summary>
        /// Marks the menu choice for language.
        /// </summary>
        /// <param name="lng">Language to be marked as selected.</param>
        private void ChangeLanguage(Language lng)
        {
            // Default is never shown as a menu item, so it has nothing to mark and is skipped.
            if (lng == Language.Default || this.buttonLanguage == null)
            {
                return;
            }

            // Every sub item is cast to ButtonItem, so only ButtonItem entries may be added under
            // the language menu.
            foreach (ButtonItem button in this.buttonLanguage.SubItems)
            {
                // Marks only the first matching item and stops; the shared "lang" option group is
                // relied on to clear the previous choice.
                if (button.Tag != null && button.Tag is Language && (Language)button.Tag == lng)
                {
                    button.Checked = true;
                    return;
                }
            }
        }

        /// <summary>
        /// Returns the language chosen.
        /// </summary>
        /// <returns>The language chosen.</returns>
        private Language GetLanguage()
        {
            if (this.buttonLanguage == null)
            {
                return Language.Default;
            }

            foreach (ButtonItem button in this.buttonLanguage.SubItems)
            {
                if (button.Checked)
                {
                    // Returns the Tag of the first checked item; a checked item without a Language
                    // tag falls back to en_US rather than Default.
                    return button.Tag != null && button.Tag is Language ? (Language)button.Tag : Language.English;
                }   
            }

            // Nothing checked, for example before any language was chosen or when no languages
            // were offered, yields Default.
            return Language.Default;
        }
    }
}
