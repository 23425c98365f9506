/*
 * Builds a vertical DotNetBar item group with two radio-style checkboxes that choose original or
 * merged category branches, and a checkbox that shows versions separately under merged branches.
 * The constructor passes each item to FormSet.GetSet and falls back to the original-branches
 * choice when neither radio is checked. Only after that does it subscribe its handlers. Each later
 * change goes to FormSet.SaveSet and then to NotifyVersionBranchesChange, which raises
 * VersionBranchesChanged only when the combined VersionBranchesSetting differs from the last
 * recorded value.
 */
using System;
using System.Collections.Generic;
using AlleVia.Common;
using AlleVia.Common.UserInterfaces.Controls;
using AlleVia.SMAP.Base;
using DevComponents.DotNetBar;

namespace AlleVia.SMAP.Controls
{
    /// <summary>
    /// Additional settings item for category viewer.
    /// </summary>
    public class CatViewerSettingsItem : ItemContainer
    {
        private readonly CheckBoxItemC rdbOriginalBranches;
        private readonly CheckBoxItemC rdbMergedBranches;
        private readonly CheckBoxItemC chkShowPerVersions;
        /// <summary>
        /// Last combined mode reported or seen, used to suppress events when a click leaves the
        /// mode unchanged.
        /// </summary>
        private CatViewer.VersionBranchesModeEnum _oldValue;

        public CatViewerSettingsItem()
        {
            BackgroundStyle.PaddingLeft = BackgroundStyle.PaddingRight = 8;
            ItemSpacing = 4;
            LayoutOrientation = eOrientation.Vertical;
            rdbOriginalBranches = new CheckBoxItemC
                                      {
                                          Name = "rdbOriginalBranches",
                                          CheckBoxStyle = eCheckBoxStyle.RadioButton,
                                          Text = Singleton<LRS>.Instance["AlleVia.SMAP.Controls",
                                                                         "CatViewerSettings.rdbOriginalCategoryStructure",
                                                                         "#Original category branches"],
                                          Tooltip = Singleton<LRS>.Instance["AlleVia.SMAP.Controls",
                                                                            "rdbOriginalCategoryStructureTooltip",
                                                                            "#Show original category branches (as designed)"],
                                          Style = eDotNetBarStyle.StyleManagerControlled
                                      };
            rdbMergedBranches = new CheckBoxItemC
                                    {
                                        Name = "rdbMergedBranches",
                                        CheckBoxStyle = eCheckBoxStyle.RadioButton,
                                        Text = Singleton<LRS>.Instance["AlleVia.SMAP.Controls",
                                                                       "CatViewerSettings.rdbUnitedCategoryStructure",
                                                                       "#Merge category branches"],
                                        Tooltip = Singleton<LRS>.Instance["AlleVia.SMAP.Controls",
                                                                          "rdbUnitedCategoryStructureTooltip",
                                                                          "#Merge the same category branches of different versions to one (the oldest) category branch"],
                                        Style = eDotNetBarStyle.StyleManagerControlled
                                    };
            chkShowPerVersions = new CheckBoxItemC
                                     {
                                         Name = "chkShowCatVersionsTooltip",
                                         Text = Singleton<LRS>.Instance["AlleVia.SMAP.Controls",
                                                                        "CatViewerSettings.chkShowCatVersions", 
                                                                        "#Show per versions"],
                                         Tooltip = Singleton<LRS>.Instance["AlleVia.SMAP.Controls",
                                                                           "chkShowCatVersionsTooltip",
                                                                           "#Show all versions below merged category branch separately"],
                                         Style = eDotNetBarStyle.StyleManagerControlled
                                     };
            SubItems.AddRange(new BaseItem[] { rdbOriginalBranches, rdbMergedBranches, chkShowPerVersions });
            // Each item goes through FormSet.GetSet before the default check below, so whatever
            // state GetSet applies takes precedence over the fallback.
            FormSet.GetSet(rdbOriginalBranches);
            FormSet.GetSet(rdbMergedBranches);
            FormSet.GetSet(chkShowPerVersions);
            // Guarantees one radio is selected; with neither checked the getter would still report
            // Original, but the UI would show no choice.
            if (!rdbOriginalBranches.Checked && !rdbMergedBranches.Checked)
            {
                rdbOriginalBranches.Checked = true;
            }
            // The per-versions option only affects merged mode, so it is disabled whenever the
            // original branches are shown.
            chkShowPerVersions.Enabled = rdbMergedBranches.Checked;
            // Baseline is taken after the defaults are applied, so the first real user change is
            // measured against the initial state.
            _oldValue = VersionBranchesSetting;
            // Handlers are attached only now, so setting Checked during setup neither saves nor
            // raises VersionBranchesChanged.
            rdbOriginalBranches.CheckedChanged += new CheckBoxChangeEventHandler(RdbBranches_CheckedChanged);
            rdbMergedBranches.CheckedChanged += new CheckBoxChangeEventHandler(RdbBranches_CheckedChanged);
            chkShowPerVersions.CheckedChanged += new CheckBoxChangeEventHandler(ChkShowPerVersions_CheckedChanged);
        }

        /// <summary>
        /// Show merged category branches.
        /// </summary>
        public bool ShowUnitedStructure { get { return rdbMergedBranches.Checked; } }

        /// <summary>
        /// Show category branches per versions separately.
        /// </summary>
        public bool ShowAllVersions { get { return chkShowPerVersions.Checked; } }

        /// <summary>
        /// Combines the three items into one flags value: not merged gives Original whatever the
        /// checkbox says; merged with per-versions checked gives MergeLowestBranch; merged without
        /// it gives MergeLowestBranch | MergeVersions.
        /// </summary>
        public CatViewer.VersionBranchesModeEnum VersionBranchesSetting
        {
            get
            {
                if (!ShowUnitedStructure)
                {
                    return CatViewer.VersionBranchesModeEnum.Original;
                }
                return ShowAllVersions
                    ? CatViewer.VersionBranchesModeEnum.MergeLowestBranch
                    : CatViewer.VersionBranchesModeEnum.MergeLowestBranch | CatViewer.VersionBranchesModeEnum.MergeVersions;
            }
        }

        public event EventHandler VersionBranchesChanged;

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Removing with new delegate instances works because delegates compare equal when
                // they have the same target and method.
                rdbOriginalBranches.CheckedChanged -= new CheckBoxChangeEventHandler(RdbBranches_CheckedChanged);
                rdbMergedBranches.CheckedChanged -= new CheckBoxChangeEventHandler(RdbBranches_CheckedChanged);
                chkShowPerVersions.CheckedChanged -= new CheckBoxChangeEventHandler(ChkShowPerVersions_CheckedChanged);
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Both radios share this handler, so switching the selection can invoke it more than once;
        /// the _oldValue comparison keeps unchanged states from raising the event again.
        /// </summary>
        private void RdbBranches_CheckedChanged(object sender, CheckBoxChangeEventArgs e)
        {
            FormSet.SaveSet((CheckBoxItemC)sender);
            // Keeps the checkbox's enabled state in step with the radios after every switch.
            chkShowPerVersions.Enabled = ShowUnitedStructure;
            NotifyVersionBranchesChange();
        }

        /// <summary>
        /// In merged mode, toggling this checkbox flips the MergeVersions bit; in original mode the
        /// setting stays Original, so the state is saved but no event is raised.
        /// </summary>
        private void ChkShowPerVersions_CheckedChanged(object sender, CheckBoxChangeEventArgs e)
        {
            FormSet.SaveSet((CheckBoxItemC)sender);
            NotifyVersionBranchesChange();
        }

        /// <summary>
        /// Listeners hear only real changes of the combined mode. _oldValue starts at the value
        /// restored at construction, so the first real change is compared against that value.
        /// </summary>
        private void NotifyVersionBranchesChange()
        {
            // The null check skips raising when there are no subscribers.
            if (_oldValue != VersionBranchesSetting && VersionBranchesChanged != null)
            {
                VersionBranchesChanged(this, EventArgs.Empty);
            }
            // Updated even when nobody listens, so a listener added later is compared against the
            // current mode rather than a stale one.
            _oldValue = VersionBranchesSetting;
        }
    }
}
