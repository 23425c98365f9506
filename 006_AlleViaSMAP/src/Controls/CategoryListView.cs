/*
 * Shows category rows from a CatDictReport in a grid and keeps its selected row in step with other
 * viewers through a shared CatSynchro. When the user moves to another row, OnRowIDChanged passes
 * the selection to CatSynchro, which raises Synchronize to every subscriber. When another viewer
 * reports a change, this grid sets SelectedID with suppressIDChangeEvent raised, so the change is
 * not echoed back. SelectedBranchVer is looked up by category id in the data source table.
 */
using System;
using C1.Win.C1FlexGrid;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Controls;
using AlleVia.SMAP.Document;

namespace AlleVia.SMAP.Controls
{

    public class CategoryListView : ReportGrid, I_CategoryViewer_NEW, I_ReportViewer
    {
        private readonly System.ComponentModel.IContainer components;

        public CategoryListView()
        {
            InitializeComponent();
        }

        [System.Diagnostics.DebuggerStepThrough]
        private void InitializeComponent()
        {
            ((System.ComponentModel.ISupportInitialize)this).BeginInit();
            this.AllowDragging = AllowDraggingEnum.None;
            IDColumnName = "id_cat";
            this.SelectionMode = SelectionModeEnum.Row;
            this.Styles.Normal.Border.Direction = BorderDirEnum.Both;
            ((System.ComponentModel.ISupportInitialize)this).EndInit();
        }

        public event System.EventHandler SelectedBranchVerChanged;

        [System.ComponentModel.Browsable(false)]
        public BranchVer SelectedBranchVer
        {
            get
            {
                return GetBranchVer(SelectedID);
            }
        }

        private CatSynchro withEventsField_mCatSynchro;
        protected CatSynchro mCatSynchro
        {
            get
            {
                return withEventsField_mCatSynchro;
            }
            set
            {
                // Unsubscribing from the old instance first means a replaced CatSynchro stops
                // calling this grid, and assigning the same instance again does not add a second
                // handler.
                if (withEventsField_mCatSynchro != null)
                {
                    withEventsField_mCatSynchro.Synchronize -= new CatSynchro.SynchroEventHandler(mCatSynchro_Synchronize);
                }
                withEventsField_mCatSynchro = value;
                if (withEventsField_mCatSynchro != null)
                {
                    withEventsField_mCatSynchro.Synchronize += new CatSynchro.SynchroEventHandler(mCatSynchro_Synchronize);
                }
            }
        }

        [System.ComponentModel.DefaultValue(typeof(CatSynchro), null)]
        public CatSynchro CatSynchro
        {
            get
            {
                return mCatSynchro;
            }
            set
            {
                mCatSynchro = value;
            }
        }

        private CatDictReport mDS;

        protected BranchVer GetBranchVer(int catID)
        {
            // Returns BranchVer.Empty when no data source is set or no row has catID, for example
            // the id -1 in the initial synchro args.
            if (mDS == null)
                return BranchVer.Empty;

            repTable.CatRow cat = ((repTable.CatDataTable)(object)((TableReport_NEW)mDS).Table).FindByid_cat(catID);
            if (cat == null)
                return BranchVer.Empty;

            return new BranchVer(cat.Branch, cat.Version, cat.aGUID);
        }

        private void mCatSynchro_Synchronize(object sender, CatSynchro.SynchroEventArgs e)
        {
            // NotifyChange passes this grid as sender, so this check skips the grid's own
            // notifications.
            if (sender == this)
                return;

            Synchronize(e);
        }

        public void Synchronize(CatSynchro.SynchroEventArgs e)
        {
            // The flag stops OnRowIDChanged from calling NotifyChange again, which would bounce
            // the selection between viewers.
            suppressIDChangeEvent = true;
            SelectedID = e.CatID;
            suppressIDChangeEvent = false;
        }

        [System.ComponentModel.DefaultValue(typeof(CatDictReport), null)]
        public override I_Report_NEW DataSource_NEW
        {
            get
            {
                return base.DataSource_NEW;
            }
            set
            {
                base.DataSource_NEW = value;
                // A null value leaves mDS null, so GetBranchVer then returns BranchVer.Empty.
                mDS = (CatDictReport)value;
            }
        }

        public override bool IsDataSourceSupported(object value)
        {
            return typeof(CatDictReport).IsInstanceOfType(value);
        }

        protected override void OnRowIDChanged(EventArgs e)
        {
            base.OnRowIDChanged(e);

            // The base handler still runs when the flag is set; only the notifications are
            // skipped.
            if (suppressIDChangeEvent)
                return;

            if (CatSynchro != null)
                CatSynchro.NotifyChange(this);

            if (SelectedBranchVerChanged != null)
                SelectedBranchVerChanged(this,e);
        }

        protected override void SetGrid_NEW()
        {
            base.SetGrid_NEW();
        }
    }
}
