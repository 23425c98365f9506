/*
 * Hosts administrator plugins as tabs of one form. On Load, InitForm asks the injected resolver
 * for plugins, skips any GUID already seen, and places each plugin's tab by its Order value, which
 * it keeps in PluginsOrder. After the tabs exist, the options button is given the style manager,
 * languages and user settings, and saved control state is restored from roaming settings. On
 * closing, the user must confirm if any plugin reports unsaved changes; once the form has closed,
 * control state is saved back. ManageHeaderButtons and InsertControlButton change the ribbon's
 * header buttons at run time.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using AlleVia.Common.Messaging;
using AlleVia.Common.Persistence;
using AlleVia.Common.UserInterfaces.Controls;
using AlleVia.Common.UserInterfaces.DotNetBar;
using DevComponents.DotNetBar;

namespace AlleVia.Common.UserInterfaces.Administrator
{
   [ExcludeFromCodeCoverage]
   public partial class MainForm : Office2007RibbonForm
   {
      #region Declarations

      private IPluginResolver _PluginResolver;
      private ISettingsManager _usersettings;
      /// <summary>
      /// Defaults to every Language value; assign it before Load, because the load handler hands
      /// this sequence to btnOptions.Initialize.
      /// </summary>
      private IEnumerable<Language> _supportedLangs = Enum<Language>.GetValues();

      public IEnumerable<Language> SupportedLanguages
      {
         get { return _supportedLangs; }
         set { _supportedLangs = value; }
      }

      /// <summary>
      /// Stays null unless assigned; like SupportedLanguages, it is only read on Load when passed
      /// to the options button.
      /// </summary>
      public ISettingsManager UserSettings { get { return _usersettings; } set { _usersettings = value; } }

      /// <summary>
      /// Maps a plugin GUID (the tab's Name) to its Order; GetNewTabIndex casts the value for every
      /// existing tab to int, so each tab added by InitForm needs an entry here.
      /// </summary>
      private Hashtable PluginsOrder = new Hashtable();

      /// <summary>
      /// Starting with an empty delegate lets the On...Click methods raise these events without a
      /// null check.
      /// </summary>
      public event EventHandler<EventArgs> AboutButtonClick = delegate { };

      public event EventHandler<EventArgs> HelpButtonClick = delegate { };

      public event EventHandler<EventArgs> InfoButtonClick = delegate { };

      #endregion Declarations

      #region Constructor

      /// <summary>
      /// The resolver is only stored here and first used on Load, so it must be non-null by then.
      /// </summary>
      public MainForm(IPluginResolver pluginResolver)
      {
         InitializeComponent();
         _PluginResolver = pluginResolver;
      }

      #endregion Constructor

      #region Events (MainForm)

      private void Smap3DAdministrator_Load(object sender, EventArgs e)
      {
         // Tabs are built before the options button is set up and before LoadControls, so restored
         // settings find the plugin tabs in place.
         InitForm();
         btnOptions.Initialize(this, styleManager, _supportedLangs, _usersettings);
         OfficeStyleManager.NotifyStyleChanged();

         OnLoadControls();
      }

      private void Smap3DAdministrator_FormClosing(object sender, FormClosingEventArgs e)
      {
         // Closing is cancelled whenever ExitApp returns false.
         e.Cancel = !ExitApp();
      }

      private void MainForm_FormClosed(object sender, FormClosedEventArgs e)
      {
         OnSaveControls();
      }

      protected virtual void OnSaveControls()
      {
         SettingsManager.Roaming.SaveControls(this);
      }

      protected virtual void OnLoadControls()
      {
         SettingsManager.Roaming.LoadControls(this);
      }

      protected virtual void OnAboutButtonClick(object sender, EventArgs e)
      {
         AboutButtonClick(sender, e);
      }

      protected virtual void OnHelpButtonClick(object sender, EventArgs e)
      {
         HelpButtonClick(sender, e);
      }

      protected virtual void OnInfoButtonClick(object sender, EventArgs e)
      {
         InfoButtonClick(sender, e);
      }

      #endregion Events (MainForm)

      #region Events (SuperTabControl)

      private void tctPanels_SelectedTabChanging(object sender, SuperTabStripSelectedTabChangingEventArgs e)
      {
         // The wait cursor stays until SelectedTabChanged puts back the default cursor.
         this.Cursor = Cursors.WaitCursor;
      }

      private void tctPanels_SelectedTabChanged(object sender, SuperTabStripSelectedTabChangedEventArgs e)
      {
         // The status bar shows the selected tab's description, or an empty string when no tab is
         // selected.
         lblInfo.Text = tctPanels.SelectedTab != null ? tctPanels.SelectedTab.Description : string.Empty;
         this.Cursor = Cursors.Default;
      }

      #endregion Events (SuperTabControl)

      #region Methods

      /// <summary>
      /// Only an index below the current item count is accepted; an index equal to or above the
      /// count adds nothing.
      /// </summary>
      public void InsertControlButton(int index, ButtonItem button)
      {
         if (index < ctrlRibbMain.Items.Count)
         {
            button.ButtonStyle = eButtonStyle.ImageAndText;
            button.ItemAlignment = eItemAlignment.Far;
            ctrlRibbMain.Items.Insert(index, button);
            ctrlRibbMain.RecalcLayout();
            ctrlRibbMain.Refresh();
         }
      }

      #region Private methods

      private void InitForm()
      {
         PluginsOrder = new Hashtable();
         List<string> pluginsGUIDetected = new List<string>();

         IEnumerable<IAdministratorPlugin> resolvedPlugins = _PluginResolver.GetResolvedPlugins().Select(plugin => plugin.Value);
         foreach (var plugin in resolvedPlugins)
         {
            // Only the first plugin with a given GUID is initialized and shown; later plugins with
            // that GUID are skipped.
            if (pluginsGUIDetected.Contains(plugin.GUID) == false)
            {
               pluginsGUIDetected.Add(plugin.GUID);
               plugin.Initialize();

               SuperTabItem tabItem = new SuperTabItem();
               tabItem.Name = plugin.GUID;
               tabItem.Text = plugin.Name;
               tabItem.Description = plugin.Description;
               tabItem.Style = eDotNetBarStyle.StyleManagerControlled;
               if (plugin.Image != null)
               {
                  tabItem.Image = plugin.Image;
               }

               // Panel creation and properties
               SuperTabControlPanel panel = new SuperTabControlPanel();
               panel.ColorSchemeStyle = eDotNetBarStyle.StyleManagerControlled;
               panel.Dock = DockStyle.Fill;
               panel.Padding = plugin.ControlPadding;
               panel.TabItem = tabItem;

               // The index is computed before this plugin's own entry is added, when every
               // existing tab already has one.
               int newIndex = GetNewTabIndex(plugin.Order);
               PluginsOrder.Add(plugin.GUID, plugin.Order);

               // Add a new tab
               this.tctPanels.Controls.Add(panel);
               this.tctPanels.Tabs.Add(tabItem, newIndex);
               tabItem.AttachedControl = panel;

               if (plugin.UserControl != null)
               {
                  panel.Controls.Add(plugin.UserControl);
               }
            }
         }

         // Tabs are ordered by Order, so the first tab is the one with the lowest Order.
         if (tctPanels.Tabs.Count > 0)
         {
            tctPanels.SelectedTab = (SuperTabItem) tctPanels.Tabs[0];
         }

         this.tctPanels.TabStyle = eSuperTabStyle.Office2007;
      }

      /// <summary>
      /// Returns the position of the first tab whose Order is greater than the given one, or the
      /// end. Example: tabs with orders 10 and 30 and a new order of 20 give 1; a new order of 30
      /// is not less than 30, so it gives 2 and tabs with equal Order keep resolver order.
      /// </summary>
      private int GetNewTabIndex(int order)
      {
         if (tctPanels.Tabs.Count == 0)
         {
            return 0;
         }

         for (int i = 0; i < tctPanels.Tabs.Count; i++)
         {
            string name = tctPanels.Tabs[i].Name;
            int value = (int) PluginsOrder[name];

            if (order < value)
            {
               return i;
            }
         }

         return tctPanels.Tabs.Count;
      }

      private bool ExitApp()
      {
         bool foundDirty = false;
         // The dirty scan stops at the first plugin with unsaved changes.
         if (_PluginResolver.GetResolvedPlugins() != null)
         {
            foreach (var plugin in _PluginResolver.GetResolvedPlugins().Select(pluign => pluign.Value))
            {
               if (plugin.IsDirty)
               {
                  foundDirty = true;
                  break;
               }
            }
         }
         if (foundDirty)
         {
            DialogResult result = MSG.Warning(MSG.Buttons.YesNo, Constants.LRS_NAMESPACE, "adminUnsaveApplication", null);
            // Only Yes lets the form close; No and any other result keep it open.
            switch (result)
            {
               case DialogResult.Yes:
                  return true;

               case DialogResult.No:
                  return false;

               default:
                  return false;
            }
         }

         return true;
      }

      public void ManageHeaderButtons(HeaderButtonsConfiguration cfg)
      {
         // Clearing removes every ribbon item, including buttons added through
         // InsertControlButton; only the configured header buttons are added back, in the order
         // the array lists them.
         ctrlRibbMain.Items.Clear();
         List<BaseItem> visibleItemsList = new List<BaseItem>();
         foreach (HeaderButtonsConfiguration.HeaderButtons headerButtonID in cfg.HeaderButtonsOrder)
         {
            if (headerButtonID == HeaderButtonsConfiguration.HeaderButtons.Options)
            {
               visibleItemsList.Add(btnOptions);
            }
            if (headerButtonID == HeaderButtonsConfiguration.HeaderButtons.About)
            {
               visibleItemsList.Add(btnAbout);
            }
            if (headerButtonID == HeaderButtonsConfiguration.HeaderButtons.Help)
            {
               visibleItemsList.Add(btnHelp);
            }
         }
         ctrlRibbMain.Items.AddRange(visibleItemsList.ToArray());
         ctrlRibbMain.RecalcLayout();
         btnOptions.SetButtonsVisibility(cfg.ShowOptionsLanguageButton, cfg.ShowOptionsLabelsButton, cfg.ShowOptionsThemesButton, cfg.ShowOptionsHelpModeButton);
      }

      #endregion Private methods

      #endregion Methods

      /// <summary>
      /// The defaults show Options, About and Help in that order, with all four option sub-buttons
      /// visible.
      /// </summary>
      public class HeaderButtonsConfiguration
      {
         public HeaderButtons[] HeaderButtonsOrder = new HeaderButtons[] {HeaderButtons.Options, HeaderButtons.About, HeaderButtons.Help};
         public bool ShowOptionsLanguageButton = true;
         public bool ShowOptionsLabelsButton = true;
         public bool ShowOptionsThemesButton = true;
         public bool ShowOptionsHelpModeButton = true;

         /// <summary>
         /// These values only identify buttons; display order comes from HeaderButtonsOrder, not
         /// from the numbers.
         /// </summary>
         public enum HeaderButtons
         {
            Options = 1,
            Help = 2,
            About = 3
         }
      }
   }
}
