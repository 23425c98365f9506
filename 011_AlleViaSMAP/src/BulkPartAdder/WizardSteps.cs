/*
 * Provides concrete wizard steps for category and properties, SolidWorks configurations, Inventor
 * Content Center and Excel input. Each step supplies its editor control and a localized name, and
 * links to its neighbours through the shared StepHashTable, so a step is created the first time it
 * is asked for. The backward links depend on the CAD system and on the report's input mapping, so
 * the category step returns to whichever source step fed it. Validate checks a step's input before
 * the wizard moves on, telling the user and returning false on failure.
 */
using System.Data;
using Microsoft.VisualBasic;
using System.Windows.Forms;
using AlleVia.Common;
using AlleVia.Common.Streams;
using AlleVia.Common.UserInterfaces.Controls;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Controls;
using AlleVia.SMAP.BulkPartAdder.Inventor;
using AlleVia.SMAP.BulkPartAdder.SolidWorks;

namespace AlleVia.SMAP.BulkPartAdder
{
	public class WizCatPropStep : WizardStep
	{
		/// <summary>
		/// The category step opens the wizard only when the report's mapping is AddExisting.
		/// </summary>
		public override bool IsFirst
		{
			get
			{
				return Report.Mapping == InputMappingType.AddExisting;
			}
		}

		protected override ControlC CreateControl()
		{
			return new CatPropEditor();
		}

		public override string Name
		{
			get
			{
				return Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaStep4CatProp", "#<bpaStep4CatProp>"];
			}
		}

		public override WizardStep GetNextStep(StepHashTable sht)
		{
			return sht[typeof(WizPartValStep)];
		}

		public override WizardStep GetPrevStep(StepHashTable sht)
		{
			// The step to go back to depends on the CAD system and on the input mapping that fed
			// this step. For example, SolidWorks with WorkSheet mapping returns the Excel step,
			// while any CAD other than SolidWorks or Inventor always returns the feature step.
			if (Base.Unicad.CADMaster.CADType == CAD_TYPE.UCCT_SOLIDWORKS)
			{
				switch (Report.Mapping)
				{
					case InputMappingType.SwConfiguration:
						return sht[typeof(WizSolidWorksConfigurationStep)];
					case InputMappingType.WorkSheet:
						return sht[typeof(WizExcelStep)];
					case InputMappingType.None:
						return sht[typeof(WizManualStep)];
				}
			}
			else if (Base.Unicad.CADMaster.CADType == CAD_TYPE.CAD_INVENTOR)
			{
				switch (Report.Mapping)
				{
					case InputMappingType.IPart:
						return sht[typeof(WizInventorIPartStep)];
					case InputMappingType.ContentCenter:
						return sht[typeof(WizInventorContentCenterStep)];
					case InputMappingType.None:
						return sht[typeof(WizManualStep)];
					case InputMappingType.WorkSheet:
						return sht[typeof(WizExcelStep)];
				}
			}
			else
			{
				return sht[typeof(WizFeatureStep)];
			}

			// Reached when SolidWorks or Inventor has a mapping not listed above, for example
			// AddExisting, for which IsFirst is true.
			return null;
		}

		public override bool FixedControl
		{
			get
			{
				return false;
			}
		}

		public override bool AllowLangChange
		{
			get
			{
				return true;
			}
		}

		/// <summary>
		/// Checks run in order and stop at the first failure. A category branch is required, an
		/// empty specification needs the user's Yes, at least one characteristic must exist, and
		/// each characteristic needs a name in the required languages.
		/// </summary>
		public override bool Validate(LogMan lm)
		{
			// Strings.Len returns 0 for null as well as for an empty string.
			if (Strings.Len(Report.rowHeader.strCatBranch) == 0)
			{
				MsgBox.Create().Show(Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaSelectCategory", "#<bpaSelectCategory>"], MessageBoxIcon.Exclamation, LogMan.strApp);
				return false;
			}
			if (string.IsNullOrWhiteSpace(Report.rowHeader.strCatSpec))
			{
				if (MsgBox.Create().Show(Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaEmptySpecification", "#<bpaEmptySpecification>"], MessageBoxButtons.YesNo, MessageBoxIcon.Question, LogMan.strApp) == DialogResult.No)
				{
					return false;
				}
			}

			var dv = DataSource.PropDefChars;
			if (dv.Count == 0)
			{
				MsgBox.Create().Show(Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaAddChar", "#<bpaAddChar>"], MessageBoxIcon.Exclamation, LogMan.strApp);
				return false;
			}

			// For characteristics all languages have to be set
			foreach (DataRowView mDr in dv)
			{
				var drPd = (MultiInfoSet.PropDefRow)mDr.Row;
				foreach (MultiInfoSet.LangDefRow drLd in Report.DataSource.LangDef)
				{
					// Outside SPF mode every language in LangDef is checked; in SPF mode only the
					// report's current language is. So with three languages defined and SPFMode
					// set, just one name per characteristic is required.
					if(!Settings.SPFMode ||  drLd.idLang == (int)Report.Lang)
					{
						var drPn = Report.DataSource.PropNames.FindByidPropidLang(drPd.idProp, drLd.idLang);
						if (drPn is null || drPn.strName.Length == 0)
						{
							// The message names the failing language by its symbol.
							MsgBox.Create().Show(Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaEmptyCharName", "#<bpaEmptyCharName>"] + "\r\n" + LRS.LangToSymbol((Language)drLd.idLang), MessageBoxIcon.Exclamation, LogMan.strApp);
							return false;
						}
					}
				}
			}

			return true;
		}
	}

	/// <summary>
	/// Sits between the SolidWorks method step and the category step, and reads its texts from the
	/// SolidWorks namespace.
	/// </summary>
	public class WizSolidWorksConfigurationStep : WizardStep
	{
		public override string LRSNamespace
		{
			get
			{
				return "AlleVia.SMAP.BulkPartAdder.SolidWorks";
			}
		}

		protected override ControlC CreateControl()
		{
			return new SolidWorksConfigurationOptions();
		}

		public override string Name
		{
			get
			{
				return Singleton<LRS>.Instance[LRSNamespace, "bpaStep2Configurations", "#<bpaStep2Configurations>"];
			}
		}

		public override bool FixedControl
		{
			get
			{
				return false;
			}
		}

		public override WizardStep GetNextStep(StepHashTable sht)
		{
			return sht[typeof(WizCatPropStep)];
		}
		public override WizardStep GetPrevStep(StepHashTable sht)
		{
			return sht[typeof(WizMethodSolidWorksStep)];
		}

		protected SolidWorksConfigurationOptions ConfigurationControl
		{
			get
			{
				return (SolidWorksConfigurationOptions)Control;
			}
		}

		public override bool Validate(LogMan lm)
		{
			// A master configuration must be entered; a failure is reported through the passed
			// LogMan rather than through a message box.
			if (!(ConfigurationControl.txtMaster.Text.Length > 0))
			{
				lm.Log(Singleton<LRS>.Instance[LRSNamespace, "bpaSelectConfigurationMaster", "#<bpaSelectConfigurationMaster>"], MsgBoxStyle.Information, LogMan.LOG_MODE.MSG);
				return false;
			}

			return true;
		}
	}

	/// <summary>
	/// Sits between the Inventor method step and the category step.
	/// </summary>
	public class WizInventorContentCenterStep : WizardStep
	{
		public override string LRSNamespace
		{
			get
			{
				return "AlleVia.SMAP.BulkPartAdder.Inventor";
			}
		}

		protected override ControlC CreateControl()
		{
			return new InventorContentCenterOptions();
		}

		public override string Name
		{
			get
			{
				return Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder.Inventor", "bpaWizStep2ContentCenter", "#<bpaWizStep2ContentCenter>"];
			}
		}

		public override bool FixedControl
		{
			get
			{
				return false;
			}
		}

		public override WizardStep GetNextStep(StepHashTable sht)
		{
			return sht[typeof(WizCatPropStep)];
		}
		public override WizardStep GetPrevStep(StepHashTable sht)
		{
			return sht[typeof(WizMethodInventorStep)];
		}

		protected InventorContentCenterOptions ContentCenterOptionsControl
		{
			get
			{
				return (InventorContentCenterOptions)Control;
			}
		}

		public override bool Validate(LogMan lm)
		{
			// Refuses to continue while the data source's VarCount is zero.
			if(DataSource.VarCount == 0)
            {
				MsgBox.Create().Show(Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaNoBulkFile", "#<bpaNoBulkFile>"], MessageBoxIcon.Exclamation, LogMan.strApp);
				return false;
            }
			return true;
		}
	}

	public class WizExcelStep : WizardStep
	{
		protected override ControlC CreateControl()
		{
			return new ExcelOptions();
		}

		public override string Name
		{
			get
			{
				return Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaStep2Excel", "#<bpaStep2Excel>"];
			}
		}

		public override WizardStep GetNextStep(StepHashTable sht)
		{
			// PSPICE Has no category step and categories will be defined by sections of the library
			if (Base.Unicad.CADMaster.CADType == CAD_TYPE.CAD_PSPICE)
				return sht[typeof(WizFeatureStep)];
			else
				return sht[typeof(WizCatPropStep)];
		}
		/// <summary>
		/// Returns to the method step that matches the CAD system, falling back to WizMethodStep
		/// for any system other than SolidWorks or Inventor.
		/// </summary>
		public override WizardStep GetPrevStep(StepHashTable sht)
		{
			switch (Base.Unicad.CADMaster.CADType)
			{
				case CAD_TYPE.UCCT_SOLIDWORKS:
					return sht[typeof(WizMethodSolidWorksStep)];
				case CAD_TYPE.CAD_INVENTOR:
					return sht[typeof(WizMethodInventorStep)];
				default:
					return sht[typeof(WizMethodStep)];
			}
		}

		public override bool OnBeforeLoad(Form parent)
		{
			// Check that at leat one Excel workbook and sheet are selected
			if (!ExcelControl.LoadExcel())
			{
				// Brings the parent form back to the front before logging the message.
				parent.Activate();
				BulkPartApp.lm.Log(Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaNoExcelSheetSelected", "#<bpaNoExcelSheetSelected>"], MsgBoxStyle.Exclamation, LogMan.LOG_MODE.MSG);
				return false;
			}

			return true;
		}

		protected ExcelOptions ExcelControl
		{
			get
			{
				return (ExcelOptions) Control;
			}
		}
	}
}
