/*
 * Serves as the base for objects inside a part document: it takes the master from a parent object,
 * reports an empty Name, and holds a settable reference to the top-level part document.
 */
namespace AlleVia.SMAP.Base.Unicad
{
    public abstract class CADPartObjectBase : CADObjectBase
    {

        #region Protected Members

        protected CADPartDocument xoTopLevelDoc;

        /// <summary>
        /// oParent must not be null, because only its master is used; it is not stored as Parent,
        /// so xParent stays null.
        /// </summary>
        internal CADPartObjectBase(CADObjectBase oParent, object CadCOMObject) : base(oParent.CADMaster, CadCOMObject)
        {
            xCADMaster = CADMaster;
            xCADSlave = xCADMaster.CADSlave;
        }

        #endregion

        #region Public Members

        public override string Name
        {
            get { return ""; }
        }

        public CADPartDocument TopLevelDocument
        {
            get { return xoTopLevelDoc; }
            set { xoTopLevelDoc = value; }
        }

        #endregion
    }
}
