/*
 * Serves as the root of the wrapper hierarchy: it pairs a CAD object with the CADMaster that owns
 * it and the CADSlave taken from that master, which derived classes use for all CAD calls. Parent
 * links form the tree that the path methods climb, and Name is left to each subclass.
 */
using System;

namespace AlleVia.SMAP.Base.Unicad
{
    public abstract class CADObjectBase
    {
        #region Protected Members

        protected object xCADObject;
        protected ICAD xCADSlave;
        protected CADMaster xCADMaster;
        /// <summary>
        /// Never assigned here, so Type returns the enum's default unless a subclass sets it.
        /// </summary>
        protected UNICAD_OBJECT_TYPE xType;
        protected string xName = "";
        protected string xKey = "";
        protected CADObjectBase xParent;

        /// <summary>
        /// CADMaster must not be null, because its slave is read immediately.
        /// </summary>
        protected internal CADObjectBase(CADMaster CADMaster, object CadCOMObject)
        {
            xCADObject = CadCOMObject;
            xCADMaster = CADMaster;
            xCADSlave = xCADMaster.CADSlave;
        }

        #endregion

        #region Public Members

        public object CADObject
        {
            get { return (xCADObject); }
            set { xCADObject = value; }
        }

        internal ICAD CADSlave
        {
            get { return (xCADSlave); }
        }

        public CADMaster CADMaster
        {
            get { return (xCADMaster); }
        }

        public string Key
        {
            get { return (xKey); }
            set { xKey = value; }
        }

        public virtual UNICAD_OBJECT_TYPE Type
        {
            get { return (xType); }
        }
        public CADObjectBase Parent
        {
            get { return (xParent); }
            set { xParent = value; }
        }

        public abstract string Name { get; }
        #endregion

    }
}
