/*
 * Shows one label and progress bar pair for each entry in a progress source's state list. Setting
 * DataSource moves the ProgressChanged subscription to the new source, forgets the tracked pairs
 * and puts the source's process name into the title. Each event creates pairs as needed, fills
 * them in order, hides any extra pairs, then shows the form with a wait cursor.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using AlleVia.SMAP.Base;


namespace AlleVia.SMAP.Controls
{
    public partial class ProgressForm
    {
        /// <summary>
        /// Captured in the constructor after InitializeComponent, so every DataSource change
        /// formats from the designer's template and not from an already formatted title.
        /// </summary>
        protected string PROCESS_NAME_1;                            //original value of text in title bar


        /// <summary>
        /// Lets a label and its bar be shown or hidden together; reading Visible checks only the
        /// label.
        /// </summary>
        protected class ProgressControlSet
        {
            public Label Label;                 //label to display the process text
            public ctrProgressBarFlat ProgressBar;  //progress bar associated with the label

            //make the progress control visible or hidden
            public bool Visible
            {
                get { return Label.Visible; }
                set
                {
                    Label.Visible = value;
                    ProgressBar.Visible = value;
                }
            }
        }


        protected List<ProgressControlSet> progressControls = new List<ProgressControlSet>();  //list of progress controls


        #region "Constructor"

        public ProgressForm()
        {
            InitializeComponent();
            PROCESS_NAME_1 = Text;
        }

        #endregion

        #region "Processing"

        #region "Data source"

        /// <summary>
        /// Detaches the handler from the previous source before replacing it, so an old source
        /// cannot keep updating these controls.
        /// </summary>
        protected IProgressMarker mDS
        {
            get
            {
                return withEventsField_mDS;
            }

            set
            {
                if (withEventsField_mDS != null)
                {
                    withEventsField_mDS.ProgressChanged -= new ProgressEventHandler(mDS_ProgressChanged);
                }

                withEventsField_mDS = value;
                if (withEventsField_mDS != null)
                {
                    withEventsField_mDS.ProgressChanged += new ProgressEventHandler(mDS_ProgressChanged);
                }
            }
        }


        private IProgressMarker withEventsField_mDS = null;

        //data source for controlling progress bars - when set, it recreates all controls
        public IProgressMarker DataSource
        {
            get
            {
                return mDS;
            }
            set
            {
                // With the list empty, the next event starts again at index 0 and creates new
                // pairs through NewProgress.
                progressControls.Clear();      //empty the list
                mDS = value;                   //keep the new value of the source

                if (value != null)
                {
                    // For example, a ProcessName of "Import" turns "#{0} - Progress" into "#Import
                    // - Progress".
                    Text = string.Format(PROCESS_NAME_1, value.ProcessName);
                }
            }
        }

        #endregion

        #region "Control operations"

        /// <summary>
        /// Adds the label before the bar in the top-down panel, so each label sits above its bar,
        /// and a pair's index in progressControls matches its index in e.State.
        /// </summary>
        protected void NewProgress()
        {
            ProgressControlSet c = new ProgressControlSet()
            {
                Label = new Label() { AutoSize = true, TextAlign = System.Drawing.ContentAlignment.BottomLeft },
                ProgressBar = new ctrProgressBarFlat()
            };
                      
            (c.ProgressBar.Controls[0].Controls[0] as Label).AutoSize = true;

            flpProgress.Controls.Add(c.Label);
            flpProgress.Controls.Add(c.ProgressBar);
            progressControls.Add(c);
        }

        #endregion

        #region "Event Handling"

        private void mDS_ProgressChanged(object sender, ProgressEventArgs e)
        {
            // Example: with 2 pairs and 3 states, a pair is created at i = 2; a later event with 1
            // state fills pair 0 and hides pairs 1 and 2.
            for (int i = 0; i <= e.State.Count - 1; i++)
            {
                if (progressControls.Count <= i)
                {
                    NewProgress();
                }

                ProgressControlSet p = progressControls[i];
                ProgressStatus e1 = e.State[i];

                p.Label.Text = e1.Text;
                p.ProgressBar.Maximum = e1.Maximum;
                p.ProgressBar.Value = e1.Current;
                p.Visible = true;
            }

            //hide empty controls
            for (int i = e.State.Count; i <= progressControls.Count - 1; i++)
                progressControls[i].Visible = false;

            //show the form
            Visible = true;
            Cursor = Cursors.WaitCursor;
        }
        #endregion

        #endregion
    }
}
