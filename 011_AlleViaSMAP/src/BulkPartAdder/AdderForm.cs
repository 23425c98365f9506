/*
 * Runs the part wizard in one dialog. Init, InitAddExisting or InitExt picks the first step.
 * ShowStep puts that step's control into pnlMain and ties the buttons to its events. Go leaves the
 * step through its own GetNextStep or GetPrevStep, after the step has written its entries into the
 * report. Every step reads and writes the one SingleLangEditReport made in the constructor, which
 * is where FilesToLoad reads the written files from. Until one of the three entry methods has run,
 * current is null.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using AlleVia.Common;
using AlleVia.Common.Streams;
using AlleVia.Common.UserInterfaces.Controls;
using AlleVia.SMAP.Base;

namespace AlleVia.SMAP.BulkPartAdder
{
	/// <summary>
	/// The wizard's dialog: it shows one step at a time in pnlMain and moves on by the steps' own
	/// GetNextStep and GetPrevStep. Every step shares one report over one MultiInfo.
	/// </summary>
	public class AdderForm : FormC
	{
		internal Panel pnlMain, pnlTop, pnlButtons;
		internal LabelC lblStep, lblHelp;
		internal LangSelect ctrLang;
		internal ButtonC btnBack, btnNext, btnFinish, btnCancel;

		private readonly SingleLangEditReport er;
		private readonly StepHashTable sht;
		private WizardStep current;

		/// <summary>When set, Cancel is disabled once the last step is reached.</summary>
		public bool DisableCancelOnFinish;

		public AdderForm(string title, string helpTopic)
		{
			InitializeComponent();
			Text = title;
			if (!DesignMode)
				Initialize(LocalLRS.CreateILRSx(), BaseSettings.SettingsManagerRoaming, Settings.CreateHelpSettings("BulkPartAdder", helpTopic));
			// Made after Initialize; sht is built over this same report, so every step it hands
			// out works on it.
			er = new SingleLangEditReport(LocalLRS.Lang) { DataSource = new MultiInfo() };
			sht = new StepHashTable(er);
			btnNext.Click += (s, e) => Go(true);
			btnBack.Click += (s, e) => Go(false);
			btnFinish.Click += (s, e) => { DialogResult = DialogResult.OK; };
			ctrLang.SelectedLangChanged += ctrLang_SelectedLangChanged;
		}

		private void InitializeComponent()
		{
			lblStep = new LabelC { Name = "lblStep", Dock = DockStyle.Top, Height = 22, Font = new Font("Tahoma", 9.75F, FontStyle.Bold) };
			lblHelp = new LabelC { Name = "lblHelp", Dock = DockStyle.Fill, WordWrap = true };
			ctrLang = new LangSelect { Name = "ctrLang", Dock = DockStyle.Bottom, Visible = false };
			pnlTop = new Panel { Name = "pnlTop", Dock = DockStyle.Top, Height = 96, Padding = new Padding(8, 4, 8, 0) };
			pnlTop.Controls.AddRange(new Control[] { lblHelp, ctrLang, lblStep });
			pnlMain = new Panel { Name = "pnlMain", Dock = DockStyle.Fill, Padding = new Padding(8) };
			btnBack = new ButtonC { Name = "btnBack", Text = "< Back", Anchor = AnchorStyles.Top | AnchorStyles.Right, Location = new Point(212, 8), Size = new Size(80, 25) };
			btnNext = new ButtonC { Name = "btnNext", Text = "Next >", Anchor = AnchorStyles.Top | AnchorStyles.Right, Location = new Point(296, 8), Size = new Size(80, 25) };
			btnFinish = new ButtonC { Name = "btnFinish", Text = "Finish", Anchor = AnchorStyles.Top | AnchorStyles.Right, Location = new Point(380, 8), Size = new Size(80, 25) };
			btnCancel = new ButtonC { Name = "btnCancel", Text = "Cancel", DialogResult = DialogResult.Cancel, Anchor = AnchorStyles.Top | AnchorStyles.Right, Location = new Point(464, 8), Size = new Size(80, 25) };
			pnlButtons = new Panel { Name = "pnlButtons", Dock = DockStyle.Bottom, Size = new Size(552, 40) };
			pnlButtons.Controls.AddRange(new Control[] { btnBack, btnNext, btnFinish, btnCancel });
			Controls.Add(pnlMain);
			Controls.Add(pnlTop);
			Controls.Add(pnlButtons);
			CancelButton = btnCancel;
			ClientSize = new Size(552, 480);
			MinimumSize = new Size(520, 400);
			Name = "AdderForm";
			StartPosition = FormStartPosition.CenterScreen;
		}

		/// <summary>Starts with the choice of the input method of the CAD system.</summary>
		public void Init()
		{
			// Only SolidWorks and Inventor have a method step of their own; any other CAD type
			// gets the general one.
			switch (Base.Unicad.CADMaster.CADType)
			{
				case CAD_TYPE.UCCT_SOLIDWORKS:
					ShowStep(sht[typeof(WizMethodSolidWorksStep)]);
					break;
				case CAD_TYPE.CAD_INVENTOR:
					ShowStep(sht[typeof(WizMethodInventorStep)]);
					break;
				default:
					ShowStep(sht[typeof(WizMethodStep)]);
					break;
			}
		}

		/// <summary>Starts at the category step with the given files as the parts.</summary>
		public void InitAddExisting(string[] aFiles)
		{
			er.Mapping = InputMappingType.AddExisting;
			er.LoadExisting(aFiles);
			ShowStep(sht[typeof(WizCatPropStep)]);
		}

		/// <summary>Starts at the extension's property step with the parts of a category.</summary>
		public void InitExt(int id_cat, int[] id_docs)
		{
			er.Mapping = InputMappingType.ExtendExisting;
			er.LoadExt(id_cat, id_docs, this);
			// Unlike the other entry steps, this one is not looked up by type; it is created here
			// and added to sht before it is shown.
			var first = new WizExtPropStep(true);
			sht.Add(first);
			ShowStep(first);
		}

		public void InitFrom(Form parent)
		{
			TopMost = parent.TopMost;
			Icon = parent.Icon;
		}

		/// <summary>The files the wizard wrote.</summary>
		public string[] FilesToLoad
		{
			get
			{
				// A set TargetFiles wins. Otherwise each variant with a non-empty output path
				// gives one file, so three variants of which one has an empty path give two.
				if (er.TargetFiles != null)
					return er.TargetFiles.Values.Cast<string>().ToArray();
				return er.DataSource.VarDef.Where(v => v.strOutputPath.Length > 0).Select(v => v.strOutputPath).ToArray();
			}
		}

		private bool ShowStep(WizardStep step)
		{
			// A step that refuses to load leaves the current step, its event handlers and the
			// buttons as they were.
			if (!step.OnBeforeLoad(this))
				return false;
			// The old step's events are let go, or it would still switch the buttons while the new
			// step is shown.
			if (current != null)
			{
				current.AllowFinishChaged -= OnAllowFinish;
				current.AllowPrevChaged -= OnAllowPrev;
				current.AllowCancelChanged -= OnAllowCancel;
			}
			current = step;
			step.AllowFinishChaged += OnAllowFinish;
			step.AllowPrevChaged += OnAllowPrev;
			step.AllowCancelChanged += OnAllowCancel;
			step.RebindReport();
			pnlMain.Controls.Clear();
			// A fixed control keeps its designed size; the others fill the page.
			step.Control.Dock = step.FixedControl ? DockStyle.None : DockStyle.Fill;
			pnlMain.Controls.Add(step.Control);
			lblStep.Text = step.Name;
			lblHelp.Text = step.HelpText ?? "";
			ctrLang.Visible = step.AllowLangChange;
			btnBack.Enabled = !step.IsFirst;
			btnNext.Enabled = !step.IsLast;
			btnFinish.Enabled = step.IsLast;
			// Back, Next and Finish follow the step's place in the sequence. Cancel is off only on
			// the last step, and only when DisableCancelOnFinish is set.
			btnCancel.Enabled = !(step.IsLast && DisableCancelOnFinish);
			step.OnAfterLoad();
			return true;
		}

		/// <summary>Next takes the step's entries and checks them; Back only takes them.</summary>
		private void Go(bool next)
		{
			Cursor = Cursors.WaitCursor;
			try
			{
				// Back passes true to UpdateReport. A false result keeps the step on screen, and
				// then Validate is never reached.
				if (!current.UpdateReport(!next))
					return;
				if (next && !current.Validate(BulkPartApp.lm))
					return;
				// A null result keeps the current step shown.
				WizardStep step = next ? current.GetNextStep(sht) : current.GetPrevStep(sht);
				if (step != null)
					ShowStep(step);
			}
			catch (Exception ex)
			{
				// An exception is only logged; the current step stays shown.
				BulkPartApp.lm.Log(ex, LogMan.LOG_MODE.ALL);
			}
			finally
			{
				Cursor = Cursors.Default;
			}
		}

		private void ctrLang_SelectedLangChanged(Language l)
		{
			// The entries made in the old language go into the data first.
			if (current != null && current.AllowLangChange && er.Lang != l)
			{
				// Runs only for a step that allows a language change and only when the language
				// really changes.
				current.UpdateReport(false);
				er.Lang = l;
				current.RebindReport();
			}
		}

		private void OnAllowFinish(bool bAllow) { btnFinish.Enabled = bAllow; }
		/// <summary>
		/// Back stays off on the first step whatever the step reports; Cancel keeps the same rule
		/// as ShowStep.
		/// </summary>
		private void OnAllowPrev(bool bAllow) { btnBack.Enabled = bAllow && !current.IsFirst; }
		private void OnAllowCancel(bool bAllow) { btnCancel.Enabled = bAllow && !(current.IsLast && DisableCancelOnFinish); }

	}
}
