/*
 * Edits the naming of extended parts held by the report: the common pattern, one pattern per
 * source file in a grid, and the choice of file names. Assigning Report rebinds the controls at
 * once. RebindReport fills them only while the report is extending: it copies extHeader into the
 * text box and radio buttons and binds the grid to er.ext.PartNames. The Apply button hands the
 * typed pattern to the report's GenerateExtPatterns, and UpdateReport accepts every step by
 * returning true.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using AlleVia.Common.UserInterfaces.Controls;

namespace AlleVia.SMAP.BulkPartAdder
{
	/// <summary>
	/// Wizard panel for the names of the extended parts: the common pattern, the pattern of each
	/// source file, and whether the file names are made from the part names.
	/// </summary>
	public class ExtPartNames : ControlC, I_SingleLangConsumer
	{
		internal LabelC lblCommon;
		internal TextBoxC txtCommon;
		internal ButtonC btnApply;
		internal DataGridView dgvNames;
		internal RadioButtonC rdbUsePartNameForFilename, rdbKeepFilename;
		protected SingleLangEditReport er;

		public ExtPartNames()
		{
			lblCommon = new LabelC { Name = "lblCommon", Text = "Part name pattern:", Location = new Point(4, 8), Size = new Size(120, 16) };
			txtCommon = new TextBoxC { Name = "txtCommon", Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right, Location = new Point(128, 6), Size = new Size(236, 21) };
			btnApply = new ButtonC { Name = "btnApply", Text = "Apply", Anchor = AnchorStyles.Top | AnchorStyles.Right, Location = new Point(368, 5), Size = new Size(76, 23) };
			dgvNames = new DataGridView { Name = "dgvNames", Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right, Location = new Point(4, 34), Size = new Size(440, 150), AllowUserToAddRows = false, AllowUserToDeleteRows = false, AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill };
			rdbUsePartNameForFilename = new RadioButtonC { Name = "rdbUsePartNameForFilename", Text = "File names from the part names", Anchor = AnchorStyles.Bottom | AnchorStyles.Left, Location = new Point(4, 190), Size = new Size(260, 20) };
			rdbKeepFilename = new RadioButtonC { Name = "rdbKeepFilename", Text = "File names from the source files", Checked = true, Anchor = AnchorStyles.Bottom | AnchorStyles.Left, Location = new Point(4, 212), Size = new Size(260, 20) };
			Controls.AddRange(new Control[] { lblCommon, txtCommon, btnApply, dgvNames, rdbUsePartNameForFilename, rdbKeepFilename });
			Name = "ExtPartNames";
			Size = new Size(448, 236);
			// The handler reads er only when clicked, so Report has to be assigned before the
			// button is used.
			btnApply.Click += (s, e) => er.GenerateExtPatterns(txtCommon.Text);
		}

		public SingleLangEditReport Report
		{
			get { return er; }
			set
			{
				er = value;
				// The value must not be null, since RebindReport reads er.Extending straight away.
				RebindReport();
			}
		}

		public void RebindReport()
		{
			// When the report is not extending, the controls keep whatever they showed before.
			if (!er.Extending)
				return;
			txtCommon.Text = er.extHeader.strCommonPattern;
			rdbUsePartNameForFilename.Checked = er.extHeader.bGenFilenames;
			rdbKeepFilename.Checked = !er.extHeader.bGenFilenames;
			// The grid's columns come from this binding, so the read-only pass below runs after
			// it.
			dgvNames.DataSource = er.ext.PartNames;
			// The source file is the key and stays as it is.
			foreach (DataGridViewColumn c in dgvNames.Columns)
				c.ReadOnly = c.Name != "strNewPartNamePattern";
		}

		public bool UpdateReport(bool onPrev)
		{
			return true;
		}
	}
}
