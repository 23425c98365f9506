using System.ComponentModel;
using AlleVia.SMAP.Base;

namespace AlleVia.SMAP.Controls
{
    /// <summary>
    /// Component for syncronization of categories.
    /// </summary>
    public class CatSynchro : Component
    {
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Adding to the container means disposing the container also disposes this coordinator.
        /// </summary>
        public CatSynchro(System.ComponentModel.IContainer Container) : this()
        {
            Container.Add(this);
        }

        public CatSynchro()
        {
            InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            // The inner container is released only on an explicit Dispose, not from a finalizer.
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        [System.Diagnostics.DebuggerStepThrough]
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
        }

        /// <summary>
        /// Delegate for the Synchronize event
        /// </summary>
        public delegate void SynchroEventHandler(object sender, SynchroEventArgs e);

        /// <summary>
        /// Syncronization event
        /// </summary>
        public event SynchroEventHandler Synchronize;

        /// <summary>
        /// Used to obtain a syncronization at any time. The
        /// hidden DeferredLoadViewer object uses it to syncronize its
        /// DataSetReport with the currently selected category if the viewer
        /// becomes visible.
        /// </summary>
        protected SynchroEventArgs mLastSynchroArgs = new SynchroEventArgs(BranchVer.Empty, -1);

        /// <summary>
        /// Defines to all listeners, which registered to the Synchronize event, that a selection changed, i.e.
        /// that the category pointed to (BranchVer) should be magnified in the respective viewer.
        /// </summary>
        /// <param name="e">SynchroEventArgs, i.e. BranchVer and CID</param>
        public void SynchronizeAll(SynchroEventArgs e)
        {
            // Store this BranchVer for syncronization after async image loaded
            mLastSynchroArgs = e;

            // The coordinator is the sender, so every listener handles this, including the viewer
            // holding the selection.
            if (Synchronize != null)
                Synchronize(this, e);
        }

        /// <summary>
        /// Notify the object, that a viewer has been changed and the listener should synchronize, the viewers should each be
        /// an object which derivs from I_CategoryViewer
        /// </summary>
        /// <param name="viewer">normally an object, that derives from I_CategoryViewer</param>
        public void NotifyChange(I_CategoryViewer_NEW viewer)
        {
            // The selection is read from the viewer, and the viewer is passed as sender so it can
            // skip its own notification.
            SynchroEventArgs e = new SynchroEventArgs(viewer.SelectedBranchVer, viewer.SelectedID);
            // Stored before raising the event, so a handler reading LastSynchroArgs already sees
            // this selection.
            mLastSynchroArgs = e;
            if (Synchronize != null)
                Synchronize(viewer, e);
        }

        /// <summary>
        /// Hidden DeferredViewerLoad needs to synchronize itself with the most recent
        /// SynchroEventArgs
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public SynchroEventArgs LastSynchroArgs
        {
            // Until the first selection this returns BranchVer.Empty with CatID -1.
            get
            {
                return mLastSynchroArgs;
            }
        }

        // Must be visible to all assemblies which use this component,
        // therefore not derived from SmartPart.EventArgs. Instead, two
        // independent parameters are in the constructor.
        public class SynchroEventArgs : System.EventArgs
        {
            /// <summary>
            /// Set only in the constructor and exposed through read-only properties, so one
            /// instance can be kept as the last selection and passed to every listener.
            /// </summary>
            protected BranchVer mBranchVer;
            protected int mCatID;

            /// <param name="BranchVer">branch and version ID, the object which should be selected</param>
            /// <param name="CatID">the database ID of the object which should be selected</param>
            public SynchroEventArgs(BranchVer BranchVer, int CatID)
            {
                mBranchVer = BranchVer;
                mCatID = CatID;
            } // SynchroEventArgs

            public BranchVer BranchVer
            {
                get
                {
                    return mBranchVer;
                }
            }

            /// <summary>
            /// if SelBranchVer is empty, this attribute will represent the category database id to synchronize with
            /// </summary>
            public int CatID
            {
                get
                {
                    return mCatID;
                }
            }

        } // SynchroEventArgs

    } // CatSynchro
}
