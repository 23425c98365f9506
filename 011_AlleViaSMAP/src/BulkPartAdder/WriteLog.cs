/*
 * A user control that runs the write step of a bulk part adding job and shows its progress and
 * log. Assigning Report stores the report and attaches the progress bar to the data source's
 * VarStart, VarIncrement and VarStop events. Process then updates the report, picks one of three
 * write calls from the mapping type and BulkPartApp.CreateMulti, and logs the outcome into the
 * rich text box. Report must be set before Process or RebindReport runs, since both dereference
 * er.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Diagnostics;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using AlleVia.Common;
using AlleVia.Common.UserInterfaces.Controls;
using AlleVia.SMAP.BulkPartAdder;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Controls;

namespace AlleVia.SMAP.BulkPartAdder
{
    [DesignerGenerated()]
    public partial class WriteLog : ControlC, I_SingleLangConsumer
    {
        protected SingleLangEditReport er;
        /// <summary>
        /// Set once the handlers are attached and never cleared, so only the data source of the
        /// first report assigned gets them.
        /// </summary>
        private bool varHandled;

        public WriteLog()
        {
            InitializeComponent();
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
        public virtual SingleLangEditReport Report
        {
            get { return er; }

            set
            {
                er = value;
                RebindReport();
            }
        }

        /// <summary>
        /// Resets the bar to the range 0..max; for example OnVarStart(50) followed by 50 increments
        /// leaves Value at 50.
        /// </summary>
        protected void OnVarStart(int max)
        {
            pbfAdd.Maximum = max;
            pbfAdd.Value = 0;
        }

        protected void OnVarIncrement()
        {
            // Pumps waiting window messages so the bar and log can repaint during a long write
            // before the bar advances by one.
            Application.DoEvents();
            pbfAdd.Value += 1;
        }

        protected void OnVarStop()
        {
            // Fills the bar even if fewer increments arrived than the announced maximum.
            pbfAdd.Value = pbfAdd.Maximum;
        }

        public void RebindReport()
        {
            if (!varHandled)
            {
                er.DataSource.VarStart += OnVarStart;
                er.DataSource.VarStop += OnVarStop;
                er.DataSource.VarIncrement += OnVarIncrement;
                varHandled = true;
            }
        }

        /// <summary>
        /// Always reports success; onPrev is ignored.
        /// </summary>
        public bool UpdateReport(bool onPrev)
        {
            return true;
        }

        public bool Process()
        {
            bool ret = false;
            // Log manager that writes its messages into rtbLog; it is closed and disposed after
            // the write attempt.
            var log = new BoxLogMan(rtbLog) { bCriticalMessageBox = false };

            try
            {
                // The report is updated first so the mapping and file lists read below reflect its
                // current state.
                er.Update();
                if (er.Mapping == InputMappingType.ExtendExisting)
                {
                    // The extend-existing path writes the XML, then calls WriteMulti or
                    // WriteSingle; both are passed the negation of BulkPartApp.EditMode.
                    er.ExtWriteXML();
                    // A null target list is replaced by an empty SortedList so the write call
                    // always receives a list.
                    if (er.TargetFiles is null)
                    {
                        er.TargetFiles = new SortedList();
                    }

                    if (BulkPartApp.CreateMulti)
                    {
                        if (er.DataSource.WriteMulti(er.SourceFiles, er.TargetFiles, log, !BulkPartApp.EditMode))
                        {
                            log.Log(Common.Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaWriteFinish", "#<bpaWriteFinish>"], MsgBoxStyle.Information, LogMan.LOG_MODE.FILE | LogMan.LOG_MODE.MSG | LogMan.LOG_MODE.BOX | LogMan.LOG_MODE.MEM);
                            ret = true;
                        }
                        else
                        {
                            log.Log(Common.Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaWriteFailed", "#<bpaWriteFailed>"], MsgBoxStyle.Exclamation, LogMan.LOG_MODE.FILE | LogMan.LOG_MODE.MSG | LogMan.LOG_MODE.BOX | LogMan.LOG_MODE.MEM);
                            ret = false;
                        }
                    }
                    else if (er.DataSource.WriteSingle(er.SourceFiles, er.TargetFiles, log, !BulkPartApp.EditMode, er.Lang))
                    {
                        log.Log(Common.Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaWriteFinish", "#<bpaWriteFinish>"], MsgBoxStyle.Information, LogMan.LOG_MODE.FILE | LogMan.LOG_MODE.MSG | LogMan.LOG_MODE.BOX | LogMan.LOG_MODE.MEM);
                        ret = true;
                        if (Settings.ApplyMaterial)
                        {
                        }
                    }
                    else
                    {
                        log.Log(Common.Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaWriteFailed", "#<bpaWriteFailed>"], MsgBoxStyle.Exclamation, LogMan.LOG_MODE.FILE | LogMan.LOG_MODE.MSG | LogMan.LOG_MODE.BOX | LogMan.LOG_MODE.MEM);
                        ret = false;
                    }
                }
                else if (er.DataSource.Write(log, er.Mapping, er.Lang, false))
                {
                    // Any other mapping goes through Write with the report's mapping and language
                    // and false as the last argument.
                    log.Log(Common.Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaWriteFinish", "#<bpaWriteFinish>"], MsgBoxStyle.Information, LogMan.LOG_MODE.FILE | LogMan.LOG_MODE.MSG | LogMan.LOG_MODE.BOX | LogMan.LOG_MODE.MEM);
                    ret = true;
                }
                else
                {
                    log.Log(Common.Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaWriteFailed", "#<bpaWriteFailed>"], MsgBoxStyle.Exclamation, LogMan.LOG_MODE.FILE | LogMan.LOG_MODE.MSG | LogMan.LOG_MODE.BOX | LogMan.LOG_MODE.MEM);
                    ret = false;
                }
            }
            catch (Exception ex)
            {
                // An exception from any step is logged to the same outputs as the finish and
                // failure messages, and the result becomes false.
                log.Log(ex, LogMan.LOG_MODE.FILE | LogMan.LOG_MODE.MSG | LogMan.LOG_MODE.BOX | LogMan.LOG_MODE.MEM);
                ret = false;
            }

            log.CloseLog();
            log.Dispose();

            // select last row, to redo scrolling
            rtbLog.Select(rtbLog.TextLength - 1, 1);

            // True only when the chosen write call returned true and nothing threw.
            return ret;
        }
    }
}
