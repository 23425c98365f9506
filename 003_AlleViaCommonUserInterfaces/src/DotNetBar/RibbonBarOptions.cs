/*
 * Builds a vertical options ribbon with a language menu, a theme menu, a tint colour picker, a
 * toolbar-labels checkbox, and Help and About buttons. Initialize must run once the bar sits on a
 * form implementing IRibbonBarOptionsForm: it casts FindForm(), builds both item columns from that
 * form's data, then loads the saved options. Each option handler changes the form's StyleManager,
 * the PanelToolbar style or the checked language, then calls SaveStyleOptions. SaveStyleOptions
 * hands the style manager and the checked language to OptionsManager. The static constructor sets
 * up localization once for the type, before any instance is built.
 */
using System;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using AlleVia.Common.Controls.Extensions;
using AlleVia.Common.Messaging;
using DevComponents.DotNetBar;

namespace AlleVia.Common.UserInterfaces.DotNetBar {
    /// <summary>
    /// Represents the Ribbon with repository options for user interface
    /// </summary>
    /// <remarks>Docking for the RibbonBar should be set to left</remarks>
    public class RibbonBarOptions : RibbonBar {
        /// <summary>
        /// Gets or sets the reference to form implementing basic functionality for theming and language support
        /// </summary>
        protected IRibbonBarOptionsForm myForm;

        #region Components
        /// <summary>
        /// Owns buttonIcons, which was created with this container.
        /// </summary>
        private IContainer components;
        /// <summary>
        /// Created in AddButtonsContainer2; LoadStyleOptions writes to it, so the containers must
        /// exist before loading.
        /// </summary>
        private CheckBoxItem checkboxTxt;
        /// <summary>
        /// Created by GetButtonLanguage. Its sub-items carry a Language in Tag and are what
        /// ChangeLanguage and GetLanguage search.
        /// </summary>
        private ButtonItem buttonLanguage;
        /// <summary>
        /// The container builders pick icons by index 0 to 8, in the key order set in
        /// InitializeComponent, so reordering the images changes which icon each button shows.
        /// </summary>
        private ImageList buttonIcons;
        #endregion Components

        #region Public Events
        /// <summary>
        /// Event is fired when the about information button is clicked
        /// </summary>
        public event EventHandler<EventArgs> AboutButtonClick = delegate { };
        /// <summary>
        /// Event is fired when the help button is clicked
        /// </summary>
        public event EventHandler<EventArgs> HelpButtonClick = delegate { };
        #endregion Public Events

        static RibbonBarOptions() {
            Utilities.AttachToDotNetBarLocalizationEvent();
            Utilities.AddUserInterfacesResourceProvider(Singleton<LRS>.Instance);
        }

        /// <summary>
        /// Initializes a new instance for <see cref="RibbonBarOptions"/>
        /// </summary>
        public RibbonBarOptions() {
            // Only loads the icon list, font and square corner styles; no items exist until
            // Initialize runs.
            InitializeComponent();
            this.Dock = System.Windows.Forms.DockStyle.Left;
        }

        private void InitializeComponent() {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RibbonBarOptions));
            this.buttonIcons = new System.Windows.Forms.ImageList(this.components);
            this.SuspendLayout();
            // 
            // buttonIcons
            // 
            this.buttonIcons.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("buttonIcons.ImageStream")));
            this.buttonIcons.TransparentColor = System.Drawing.Color.Transparent;
            this.buttonIcons.Images.SetKeyName(0, "16_About.ico");
            this.buttonIcons.Images.SetKeyName(1, "16_Help.ico");
            this.buttonIcons.Images.SetKeyName(2, "16_ColorSelection.ico");
            this.buttonIcons.Images.SetKeyName(3, "16_Themes.ico");
            this.buttonIcons.Images.SetKeyName(4, "16_ThemeBlack.ico");
            this.buttonIcons.Images.SetKeyName(5, "16_ThemeBlue.ico");
            this.buttonIcons.Images.SetKeyName(6, "16_ThemeSilver.ico");
            this.buttonIcons.Images.SetKeyName(7, "16_ThemeOffice2013.ico");
            this.buttonIcons.Images.SetKeyName(8, "16_ThemeOffice2016.ico");
            this.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ResumeLayout(false);
        }

        #region Buttons

        #region Language
        /// <summary>
        /// The restart notice is shown on every click, before the Tag is checked. The new language
        /// is only recorded and saved here, not applied.
        /// </summary>
        private void buttonLngItem_Click(object sender, EventArgs e) {
            MSG.Info(Constants.LRS_NAMESPACE, "StyleOptions.LngChangeAfterRestart", (IWin32Window)null,
                                   "New language will be applied after application restart.");
            var @this = sender as ButtonItem;
            if(@this != null && @this.Tag != null && @this.Tag is Language) {
                // Must run before saving, because SaveStyleOptions reads the language back from
                // whichever item is checked.
                ChangeLanguage((Language) @this.Tag);
                SaveStyleOptions();
            }
        }
        #endregion Language

        #region Toolbar
        /// <summary>
        /// Toggles the style: ImageAndText becomes Default, and any other style becomes
        /// ImageAndText. Every PanelToolbar under the form is updated, then the result is saved.
        /// </summary>
        private void chkTxt_Click(object sender, EventArgs e) {
            // Captured before the change, so the new style is chosen from the previous one.
            var bs = PanelToolbar.ToolbarButtonStyle;
            PanelToolbar.ChangeBarButtonStyle(myForm.Controls,
                     bs == DevComponents.DotNetBar.eButtonStyle.ImageAndText
                      ? DevComponents.DotNetBar.eButtonStyle.Default
                      : DevComponents.DotNetBar.eButtonStyle.ImageAndText);
            var @this = sender as ButtonItem;
            if(@this != null)
                @this.Checked = !(bs == DevComponents.DotNetBar.eButtonStyle.ImageAndText);
            SaveStyleOptions();
        }
        #endregion Toolbar

        #region Styling
        /// <summary>
        /// Each theme button clears the tint first, so a colour picked earlier does not carry over
        /// to the predefined theme. NotifyStyleChanged follows both property changes, and saving
        /// comes last so the stored values match what is shown.
        /// </summary>
        private void buttonStyleOffice2016_Click(object sender, System.EventArgs e) {
            myForm.StyleManager.ManagerColorTint = System.Drawing.Color.Empty;
            myForm.StyleManager.ManagerStyle = DevComponents.DotNetBar.eStyle.Office2016;
            OfficeStyleManager.NotifyStyleChanged();
            this.SaveStyleOptions();
        }

        /// <summary>
        /// Same steps as the Office 2016 handler, using Office2013.
        /// </summary>
        private void buttonStyleOffice2013_Click(object sender, System.EventArgs e) {
            myForm.StyleManager.ManagerColorTint = System.Drawing.Color.Empty;
            myForm.StyleManager.ManagerStyle = DevComponents.DotNetBar.eStyle.Office2013;
            OfficeStyleManager.NotifyStyleChanged();
            this.SaveStyleOptions();
        }

        /// <summary>
        /// Same steps, using Office2010Black.
        /// </summary>
        private void buttonStyleOffice2010Black_Click(object sender, System.EventArgs e) {
            myForm.StyleManager.ManagerColorTint = System.Drawing.Color.Empty;
            myForm.StyleManager.ManagerStyle = DevComponents.DotNetBar.eStyle.Office2010Black;
            OfficeStyleManager.NotifyStyleChanged();
            this.SaveStyleOptions();
        }

        /// <summary>
        /// Same steps, using Office2010Blue.
        /// </summary>
        private void buttonStyleOffice2010Blue_Click(object sender, System.EventArgs e) {
            myForm.StyleManager.ManagerColorTint = System.Drawing.Color.Empty;
            myForm.StyleManager.ManagerStyle = DevComponents.DotNetBar.eStyle.Office2010Blue;
            OfficeStyleManager.NotifyStyleChanged();
            this.SaveStyleOptions();
        }

        /// <summary>
        /// Same steps, using Office2010Silver.
        /// </summary>
        private void buttonStyleOffice2010Silver_Click(object sender, System.EventArgs e) {
            myForm.StyleManager.ManagerColorTint = System.Drawing.Color.Empty;
            myForm.StyleManager.ManagerStyle = DevComponents.DotNetBar.eStyle.Office2010Silver;
            OfficeStyleManager.NotifyStyleChanged();
            this.SaveStyleOptions();
        }

        /// <summary>
        /// Picking a colour also forces the Office2010Black style before the tint is applied; a
        /// later theme button clears the tint again. The cast relies on this handler being attached
        /// only to the ColorPickerDropDown in AddButtonsContainer1.
        /// </summary>
        private void colorPicker_SelectedColorChanged(object sender, System.EventArgs e) {
            var picker = (ColorPickerDropDown)sender;
            myForm.StyleManager.ManagerStyle = DevComponents.DotNetBar.eStyle.Office2010Black;
            myForm.StyleManager.ManagerColorTint = picker.SelectedColor;
            OfficeStyleManager.NotifyStyleChanged();
            this.SaveStyleOptions();
        }
        #endregion Styling
        #endregion Buttons

        #region Events
        /// <summary>
        /// Raises the <see cref="AboutButtonClick" /> event
        /// </summary>
        /// <param name="sender">originating the event</param>
        /// <param name="e">event arguments</param>
        protected virtual void OnAboutButtonClick(object sender, EventArgs e) {
            // AboutButtonClick starts with an empty delegate, so it is raised without a null
            // check. The sender passed on is the clicked button item.
            AboutButtonClick(sender,e);
        }

        /// <summary>
        /// Raises the <see cref="HelpButtonClick" /> event
        /// </summary>
        /// <param name="sender">originating the event</param>
        /// <param name="e">event arguments</param>
        protected virtual void OnHelpButtonClick(object sender, EventArgs e) {
            // Like OnAboutButtonClick, this relies on the empty delegate set at declaration.
            HelpButtonClick(sender, e);
        }
        #endregion Events

        #region Methods
        /// <summary>
        /// Initializes this ribbonbar and all containing buttons
        /// </summary>
        public void Initialize() {
            // FindForm returns null while the bar is not on a form, and the cast then leaves
            // myForm null. GetButtonLanguage and the handlers dereference myForm, so this call
            // needs a hosting form that implements IRibbonBarOptionsForm.
            myForm = (IRibbonBarOptionsForm) this.FindForm();
            // Builds buttonLanguage, which ChangeLanguage needs during loading.
            AddButtonsContainer1();
            this.AddButtonsContainer2();
            this.Text = Singleton<LRS>.Instance[Constants.LRS_NAMESPACE, "rboOptions", "Options"];
            // Runs last, after checkboxTxt and the language entries exist, so both can be synced
            // to the loaded values.
            LoadStyleOptions();
        }
        /// <summary>
        /// Builds the first column from top to bottom, in the order items are added: the language
        /// menu, the themes drop-down with five predefined styles, then the tint colour picker.
        /// </summary>
        private void AddButtonsContainer1() {
            var hostContainer = new ItemContainer {
                BackgroundStyle = { CornerType = eCornerType.Square },
                LayoutOrientation = eOrientation.Vertical,
                Name = "vcontTheme"
            };
            hostContainer.SubItems.Add(GetButtonLanguage());
            var themeButton = new ButtonItem {
                AutoExpandOnClick = true,
                ButtonStyle = eButtonStyle.ImageAndText,
                ImagePaddingVertical = 5,
                Name = "btnThemes",
                Text = Singleton<LRS>.Instance[Constants.LRS_NAMESPACE, "rboThemes", "#Themes"],
                Tooltip = Singleton<LRS>.Instance[Constants.LRS_NAMESPACE, "rboThemesTooltip", "#Choose one from the predefined user interface theme"],
                Image = this.buttonIcons.Images[3]
            };
            // fontItem is reused for each of the five theme entries. Each entry is wired to its
            // own handler and then added under themeButton.
            var fontItem = new ButtonItem {
                Name = "btnThemeOffice2016",
                Text = Singleton<LRS>.Instance[Constants.LRS_NAMESPACE, "rboOffice2016", "#Office 2016"],
                Image = this.buttonIcons.Images[8]
            };
            fontItem.Click += this.buttonStyleOffice2016_Click;
            themeButton.SubItems.Add(fontItem);
            fontItem = new ButtonItem {
                Name = "btnThemeOffice2013",
                Text = Singleton<LRS>.Instance[Constants.LRS_NAMESPACE, "rboOffice2013", "#Office 2013"],
                Image = this.buttonIcons.Images[7]
            };
            fontItem.Click += this.buttonStyleOffice2013_Click;
            themeButton.SubItems.Add(fontItem);
            fontItem = new ButtonItem {
                Name = "btnThemeOffice2010Black",
                Text = Singleton<LRS>.Instance[Constants.LRS_NAMESPACE, "rboOffice2010Black", "#Black"],
                Image = this.buttonIcons.Images[4]
            };
            fontItem.Click += this.buttonStyleOffice2010Black_Click;
            themeButton.SubItems.Add(fontItem);
            fontItem = new ButtonItem {
                Name = "btnThemeOffice2010Blue",
                Text = Singleton<LRS>.Instance[Constants.LRS_NAMESPACE, "rboOffice2010Blue", "#Blue"],
                Image = this.buttonIcons.Images[5]
            };
            fontItem.Click += this.buttonStyleOffice2010Blue_Click;
            themeButton.SubItems.Add(fontItem);
            fontItem = new ButtonItem {
                Name = "btnThemeOffice2010Silver",
                Text = Singleton<LRS>.Instance[Constants.LRS_NAMESPACE, "rboOffice2010Silver", "#Silver"],
                Image = this.buttonIcons.Images[6]
            };
            fontItem.Click += this.buttonStyleOffice2010Silver_Click;
            themeButton.SubItems.Add(fontItem);
            hostContainer.SubItems.Add(themeButton);
            var colorPickerDropDown = new ColorPickerDropDown {
                ButtonStyle = eButtonStyle.ImageAndText,
                DisplayMoreColors = false,
                ImagePaddingVertical = 5,
                Name = "btnThemeColor",
                Text = Singleton<LRS>.Instance[Constants.LRS_NAMESPACE, "rboColor", "Colour"],
                Tooltip = Singleton<LRS>.Instance[Constants.LRS_NAMESPACE, "rboColorTooltip", "Choose user interface specific colour"]
            };
            colorPickerDropDown.Image = this.buttonIcons.Images[2];
            // Selecting a colour sets the tint and also overwrites ManagerStyle, through
            // colorPicker_SelectedColorChanged.
            colorPickerDropDown.SelectedColorChanged += this.colorPicker_SelectedColorChanged;
            hostContainer.SubItems.Add(colorPickerDropDown);
            // Added before AddButtonsContainer2 runs, so this column comes first in Items.
            this.Items.Add(hostContainer);
       }
        /// <summary>
        /// Builds the second column: the labels checkbox in its own sub-container with margins,
        /// then Help and About. The Help and About clicks are routed through the virtual On methods
        /// to the public events.
        /// </summary>
        private void AddButtonsContainer2() {
            var hostContainer = new ItemContainer {
                BackgroundStyle = { CornerType = eCornerType.Square },
                LayoutOrientation = eOrientation.Vertical,
                Name = "vcontOptions"
            };
            var twHost = new ItemContainer {
                BackgroundStyle = { CornerType = eCornerType.Square },
                LayoutOrientation = eOrientation.Vertical,
                Name = "vsubcontCheckbox",
            };
            twHost.BackgroundStyle.MarginTop = 2;
            twHost.BackgroundStyle.MarginBottom = 1;
            twHost.BackgroundStyle.MarginLeft = 4;
            // Starts checked, but LoadStyleOptions overwrites Checked from the loaded button
            // style.
            this.checkboxTxt = new CheckBoxItem {
                Name = "chkShowToolbarTexts",
                Checked = true,
                Text = Singleton<LRS>.Instance[Constants.LRS_NAMESPACE, "rboBtnTexts", "#Labels"],
                Tooltip = Singleton<LRS>.Instance[Constants.LRS_NAMESPACE, "rboBtnTextsTooltip", "#Display labels for all toolbar buttons"],
                CheckBoxPosition = eCheckBoxPosition.Left,
                CheckSignSize = new System.Drawing.Size(13, 13)
            };
            this.checkboxTxt.Click += chkTxt_Click;
            twHost.SubItems.Add(this.checkboxTxt);
            hostContainer.SubItems.Add(twHost);
            var helpButton = new ButtonItem {
                ButtonStyle = eButtonStyle.ImageAndText,
                ImagePaddingVertical = 5,
                Name = "btnHelpX",
                Text = Singleton<LRS>.Instance[Constants.LRS_NAMESPACE, "rboHelp", "Help"],
                Tooltip = Singleton<LRS>.Instance[Constants.LRS_NAMESPACE, "rboHelpTooltip", "Show help documentation"],
                Image = this.buttonIcons.Images[1],
                CanCustomize = false
            };
            // Subscribing the virtual method lets a subclass override OnHelpButtonClick and change
            // what a click does.
            helpButton.Click += this.OnHelpButtonClick;
            hostContainer.SubItems.Add(helpButton);
            var aboutButton = new ButtonItem {
                ButtonStyle = eButtonStyle.ImageAndText,
                ImagePaddingVertical = 5,
                Name = "btnAboutX",
                Text = Singleton<LRS>.Instance[Constants.LRS_NAMESPACE, "rboAbout", "About"],
                Tooltip = Singleton<LRS>.Instance[Constants.LRS_NAMESPACE, "rboAboutTooltip", "Show about dialogue"],
                Image = this.buttonIcons.Images[0],
                CanCustomize = false
            };
            aboutButton.Click += this.OnAboutButtonClick;
            hostContainer.SubItems.Add(aboutButton);
            this.Items.Add(hostContainer);
        }

        /// <summary>
        /// Lists only languages that are in myForm.AvailableLanguages and are not Default. A null
        /// list gives an empty menu.
        /// </summary>
        private ItemContainer GetButtonLanguage() {
            var hostContainer = new ItemContainer {
                BackgroundStyle = { CornerType = eCornerType.Square },
                LayoutOrientation = eOrientation.Horizontal,
                Name = "hcontLanguage"
            };
            buttonLanguage = new ButtonItem {
                AutoExpandOnClick = true,
                ButtonStyle = eButtonStyle.ImageAndText,
                Image = null,
                ImagePaddingVertical = 5,
                Name = "btnLanguage",
                Text = Singleton<LRS>.Instance[Constants.LRS_NAMESPACE, "StyleOptions.lblLanguage", "Language"],
                Tooltip = Singleton<LRS>.Instance[Constants.LRS_NAMESPACE, "StyleOptions.lblLanguageTT", "Choose one from the offered user interface language"],
            };

            foreach(var lng in System.Enum.GetValues(typeof(Language))) {
                // Reads AvailableLanguages through myForm, so Initialize must set myForm before
                // this runs. Entries follow the enum's declaration order, not the list's order.
                if(lng != null && (Language)lng != Language.Default && myForm.AvailableLanguages != null && myForm.AvailableLanguages.Any(item => item == (Language)lng)) {
                    // Named after the enum value, for example btnLngEnglish.
                    var btn = new ButtonItem {
                        Name = "btnLng" + lng,
                        Text = Singleton<LRS>.Instance.GetEnum(Constants.LRS_ENUM_NAMESPACE, (Language)lng)
                    };
                    // GetIcon may return null. The entry then has no image, and ChangeLanguage
                    // will copy that null to the menu button.
                    var image = ((Language)lng).GetIcon();
                    btn.Image = image == null ? null : image.ToBitmap();
                    btn.OptionGroup = "lang";
                    // Holds the boxed Language that ChangeLanguage and GetLanguage compare
                    // against.
                    btn.Tag = lng;
                    btn.Click += this.buttonLngItem_Click;
                    buttonLanguage.SubItems.Add(btn);
                }
            }
            hostContainer.SubItems.Add(buttonLanguage);
            return hostContainer;
        }

        /// <summary>
        /// Saves user interface settings
        /// </summary>
        protected void SaveStyleOptions() {
            // With no language checked, Default is saved. On the next load it turns into
            // English.
            OptionsManager.SaveStyleOptions(myForm.StyleManager, GetLanguage());
        }

        /// <summary>
        /// Loads user interface settings
        /// </summary>
        protected void LoadStyleOptions() {
            Language lng;
            // Applies the toolbar style and theme to the form first; the checkbox and language
            // menu are then synced from the results.
            AlleVia.Common.UserInterfaces.DotNetBar.OptionsManager.LoadStyleOptions(myForm.StyleManager, myForm.Controls, out lng);
            checkboxTxt.Checked = PanelToolbar.ToolbarButtonStyle == DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            // When loading threw, lng is Default. No entry carries Default, so nothing gets
            // checked and the menu button keeps no icon.
            ChangeLanguage(lng);
        }

        /// <summary>
        /// Checks the first entry whose Tag equals lng and shows its icon on the menu button. Other
        /// entries are not touched here, and nothing changes when no entry matches.
        /// </summary>
        private void ChangeLanguage(Language lng) {
            foreach(var item in buttonLanguage.SubItems) {
                // The cast relies on GetButtonLanguage adding only ButtonItem entries.
                var item1 = ((ButtonItem)item);
                if(item1.Tag != null && item1.Tag is Language && ((Language)item1.Tag) == lng) {
                    buttonLanguage.Image = item1.Image;
                    item1.Checked = true;
                    break;
                }
            }
        }

        /// <summary>
        /// Returns the first checked entry's language, or Default when none is checked.
        /// </summary>
        private Language GetLanguage() {
            foreach(var item in buttonLanguage.SubItems) {
                var item1 = ((ButtonItem)item);
                if(item1.Checked) {
                    // The first checked entry wins; a checked entry without a Language tag reports
                    // English.
                    return (item1.Tag != null && item1.Tag is Language) ? ((Language)((ButtonItem)item).Tag) : Language.English;
                }
            }
            return Language.Default;
        }
        #endregion
    }
}
