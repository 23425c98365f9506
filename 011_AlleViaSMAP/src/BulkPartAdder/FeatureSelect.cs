/*
 * Chooses which feature the parts get and writes that choice into the report's MultiInfo.
 * RebindReport sets the radio button and its value from FeatureType, PipingCSPairs and BCClass.
 * UpdateReport clears the properties of the features not chosen, sets FeatureType and loads the
 * chosen feature's attributes. The class combo is filled in the order of BCStream.AllClasses, so a
 * combo index and an AllClasses index name the same class in both directions.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using AlleVia.Common.Streams;
using AlleVia.Common.UserInterfaces.Controls;

namespace AlleVia.SMAP.BulkPartAdder
{
	/// <summary>
	/// Wizard panel for the feature of the parts: none, piping with its number of connection pairs,
	/// or a fastener system with its class. The feature's attributes become properties of the parts.
	/// </summary>
	public class FeatureSelect : ControlC, I_SingleLangConsumer
	{
		internal RadioButtonC rdbNone, rdbPiping, rdbFastener;
		internal NumericUpDown nudCSPairs;
		internal ComboC cmbBCClass;
		protected SingleLangEditReport er;

		public FeatureSelect()
		{
			rdbNone = new RadioButtonC { Name = "rdbNone", Text = "No feature", Checked = true, Location = new Point(8, 8), Size = new Size(200, 20) };
			rdbPiping = new RadioButtonC { Name = "rdbPiping", Text = "Piping, connection pairs:", Location = new Point(8, 36), Size = new Size(200, 20) };
			// Piping takes 1 to 4 connection pairs, so a PipingCSPairs outside that range makes
			// the assignment in RebindReport throw.
			nudCSPairs = new NumericUpDown { Name = "nudCSPairs", Minimum = 1, Maximum = 4, Value = 1, Location = new Point(216, 36), Size = new Size(60, 20) };
			rdbFastener = new RadioButtonC { Name = "rdbFastener", Text = "Fastener system, class:", Location = new Point(8, 64), Size = new Size(200, 20) };
			cmbBCClass = new ComboC { Name = "cmbBCClass", DropDownStyle = ComboBoxStyle.DropDownList, Location = new Point(216, 64), Size = new Size(160, 21) };
			foreach (BCStream.BC_CLASS c in BCStream.AllClasses)
				cmbBCClass.Items.Add(BCStream.ClassToString(c));
			// Starting at the first class keeps SelectedIndex valid for UpdateReport even if the
			// user never opens the list; this needs AllClasses to hold at least one class.
			cmbBCClass.SelectedIndex = 0;
			Controls.AddRange(new Control[] { rdbNone, rdbPiping, nudCSPairs, rdbFastener, cmbBCClass });
			Name = "FeatureSelect";
			Size = new Size(448, 96);
		}

		public SingleLangEditReport Report
		{
			get { return er; }
			set
			{
				er = value;
				RebindReport();
			}
		}

		public void RebindReport()
		{
			MultiInfo mi = er.DataSource;
			switch (mi.FeatureType)
			{
				case MultiInfo.FEATURE_TYPE.PIPING:
					rdbPiping.Checked = true;
					nudCSPairs.Value = mi.PipingCSPairs;
					break;
				case MultiInfo.FEATURE_TYPE.FASTENER_SYSTEM:
					rdbFastener.Checked = true;
					cmbBCClass.SelectedIndex = Array.IndexOf(BCStream.AllClasses, mi.BCClass);
					break;
				default:
					rdbNone.Checked = true;
					break;
			}
		}

		/// <summary>Loads the chosen feature's attributes into the data and drops those of the other features.</summary>
		public bool UpdateReport(bool onPrev)
		{
			MultiInfo mi = er.DataSource;
			if (rdbPiping.Checked)
			{
				// The fastener properties are cleared first, so switching from fastener to piping
				// leaves none of them on the parts.
				mi.ClearProps(PROP_CLASS.BC);
				mi.FeatureType = MultiInfo.FEATURE_TYPE.PIPING;
				mi.LoadPiping((int)nudCSPairs.Value);
			}
			else if (rdbFastener.Checked)
			{
				mi.ClearProps(PROP_CLASS.PIPING);
				mi.FeatureType = MultiInfo.FEATURE_TYPE.FASTENER_SYSTEM;
				mi.LoadBC(BCStream.AllClasses[cmbBCClass.SelectedIndex]);
			}
			else
			{
				// With no feature, properties of both kinds are cleared, whatever was chosen
				// before.
				mi.ClearProps(PROP_CLASS.BC);
				mi.ClearProps(PROP_CLASS.PIPING);
				mi.FeatureType = MultiInfo.FEATURE_TYPE.COMMON;
			}
			return true;
		}
	}
}
