/*
 * Provides a menu item for choosing default, online or local help, stored under the settings key
 * UseLocalHelp. Its three check sub-items are refreshed from the stored value on each expand.
 * Clicking a sub-item writes the value and saves the settings at once. Initialize must run before
 * the menu is expanded or clicked, because the setting is read and written through the settings
 * manager it supplies; it also sets the localized texts. HelpSettings only carries the five values
 * given to its constructor.
 */
using System.Collections.Generic;
using System.ComponentModel;
using AlleVia.Common.Persistence;

namespace AlleVia.Common.UserInterfaces.Controls
{
	[Description("Submenu for online/offline help switch")]
	[ToolboxItem(true)]
	public class HelpButtonC : ToolStripMenuItemC, IVisitable
	{
		private ILRS _lrs;
		private ISettingsManager _sett;
		public HelpButtonC()
		{
			ImageFixedSize = new System.Drawing.Size(16, 16);
			ColorTable = Defaults.DotNetBar_ButtonItem_ColorTable;
			ThemeAware = Defaults.DotNetBar_ThemeAware;

			// Shortcuts are cleared when the text changes while the item is visible under the
			// hook, unless DoNotDisableShortcutWhenHooked is set. The next line sets it, so text
			// changes on this item, including those in Initialize, keep its shortcuts.
			this.TextChanged += (s, e) => { if (!DoNotDisableShortcutWhenHooked && Visible && Defaults.UseHook) { Shortcuts.Clear(); } };
			DoNotDisableShortcutWhenHooked = true;
			Text = "Help source";
			// The Name values cbDHelp, cbOHelp and cbLHelp are the keys Initialize uses to find
			// these items in SubItems.
			ToolStripMenuItemC cbDHelp = new ToolStripMenuItemC() { Name = "cbDHelp", Text = "Default" };
			ToolStripMenuItemC cbOHelp = new ToolStripMenuItemC() { Name = "cbOHelp", Text = "Use online help" };
			ToolStripMenuItemC cbLHelp = new ToolStripMenuItemC() { Name = "cbLHelp", Text = "Use local help" };
			SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] { cbDHelp, cbOHelp, cbLHelp });

			ExpandChange += (s, e) =>
				{
					// Exactly one item ends up checked: Default when nothing is stored, online for
					// false, local for true.
					cbDHelp.Checked = !UseLocalHelp.HasValue;
					if (UseLocalHelp.HasValue)
					{
						cbOHelp.Checked = !UseLocalHelp.Value;
						cbLHelp.Checked = UseLocalHelp.Value;
					}
					else
					{
						cbOHelp.Checked = false;
						cbLHelp.Checked = false;
					}
				};
			cbDHelp.Click += (s, e) => UseLocalHelp = null;
			cbOHelp.Click += (s, e) => UseLocalHelp = false;
			cbLHelp.Click += (s, e) => UseLocalHelp = true;
		}

		[Browsable(false),DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		private bool? UseLocalHelp {
			get
			{
				// A blank setting reads as null, meaning the default source; other text goes
				// through bool.TryParse, and text that does not parse reads as false.
				string s = _sett["UseLocalHelp"];
				if (string.IsNullOrWhiteSpace(s))
				{
					return null;
				}
				bool b;
				bool.TryParse(s, out b);
				return b;
			}
			set
			{
				// For null, Nullable ToString gives an empty string, which the getter reads back
				// as null.
				_sett["UseLocalHelp"] = value.ToString();
				_sett.Save();
			}
		}

		public void Initialize(ILRS Lrs, ISettingsManager Settings)
		{
			_lrs = Lrs;
			_sett = Settings;
			// Each lookup passes the component name, a key and the English text as fallback.
			Text = _lrs["AlleVia.Common.UserInterfaces", "HelpButton", "Help source"];
			SubItems["cbDHelp"].Text = _lrs["AlleVia.Common.UserInterfaces", "HelpButton.cbDHelp", "Default"];
			SubItems["cbOHelp"].Text = _lrs["AlleVia.Common.UserInterfaces", "HelpButton.cbOHelp", "Use online help"];
			SubItems["cbLHelp"].Text = _lrs["AlleVia.Common.UserInterfaces", "HelpButton.cbLHelp", "Use local help"];

		}

		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public new bool ThemeAware
		{
			get { return base.ThemeAware; }
			// The assigned value is ignored; Defaults.DotNetBar_ThemeAware is always applied, and
			// the ColorTable setter below likewise always applies the default color table.
			set { base.ThemeAware = Defaults.DotNetBar_ThemeAware; }
		}
		[Browsable(false)]
		public new DevComponents.DotNetBar.eButtonColor ColorTable { get { return base.ColorTable; } set { base.ColorTable  = Defaults.DotNetBar_ButtonItem_ColorTable; } }

		/// <summary>
		/// Visits this item first, then each sub-item, then Command if present. Visitable sub-items
		/// recurse through their own Accept; the others are visited as BaseItem.
		/// </summary>
		public override void Accept(IVisitor Visitor)
		{
			Visitor.GetVisitorForType<HelpButtonC>().Visit(this);
			foreach (DevComponents.DotNetBar.BaseItem di in SubItems)
			{
				IVisitable ti = di as IVisitable;
				if (ti == null)
				{
					Visitor.GetVisitorForType<DevComponents.DotNetBar.BaseItem>().Visit(di);
				}
				else
				{
					ti.Accept(Visitor);
				}
			}
			if (Command != null)
			{
				if (Command is IVisitable)
				{
					(Command as IVisitable).Accept(Visitor);
				}
				else
				{
					Visitor.GetVisitorForType<DevComponents.DotNetBar.Command>().Visit(Command);
				}
			}

		}



	}

	/// <summary>
	/// Immutable holder for help provider namespaces, project namespace, keyword and the local-help
	/// flag.
	/// </summary>
	public class HelpSettings
	{
		public string ProviderNamespaceOnline { get; }
		public string ProviderNamespaceOffline { get; }
		public string ProjectNamespace { get; }
		public string Keyword { get; }
		public bool UseLocalHelp { get; }

		public HelpSettings(string providerNamespaceOnline, string providerNamespaceOnffline, string projectNamespace, string keyword, bool useLocalHelp)
		{
			ProviderNamespaceOnline = providerNamespaceOnline;
			ProviderNamespaceOffline = providerNamespaceOnffline;
			ProjectNamespace = projectNamespace;
			Keyword = keyword;
			UseLocalHelp = useLocalHelp;
		}
	}

}
