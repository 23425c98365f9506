using System.Drawing;
using System.Windows.Forms;
using AlleVia.SMAP.Base.Unicad;
using VBCom = Microsoft.VisualBasic;
using HostCom = System.Runtime.InteropServices;

namespace AlleVia.SMAP.Base.Unicad
{
	/// <summary>
	/// Wraps a host part document. Its type is set to uPART, and it keeps the models found in it
	/// keyed by their host object.
	/// </summary>
	public class CADPartDocument : AlleVia.SMAP.Base.Unicad.CADDocumentBase
	{

		#region variables

		protected   AlleVia.SMAP.Base.Unicad.CADPartObjects xModels;

		#endregion

		#region properties	

		public override string Name
		{
			get
			{
				// The name is fetched from the host on every read and cached in xName, so a rename
				// or save-as in the host shows up here without any explicit refresh.
				xName = CADSlave.GetDocumentName(xCADObject);
				return xName;
			}
		}

		public   AlleVia.SMAP.Base.Unicad.CADPartObjects Models
		{
			get {return xModels;}
			set {xModels = value;}
		}

		public override bool Dirty
		{
			// The dirty state lives only in the host document; nothing is cached here, so a set
			// goes straight through to the host.
			get { return xCADSlave.GetDocumentDirtyState(xCADObject); }
			set { xCADSlave.SetDocumentDirtyState(xCADObject, value); }
		}

		#endregion



		#region constructors

		internal CADPartDocument(AlleVia.SMAP.Base.Unicad.CADMaster CADMaster, object oCadCOMObject ) : base (CADMaster, oCadCOMObject )
		{
            // The key starts empty, and the base fields are assigned again here after the base
            // constructor has run.
            xKey = "";
            xCADObject = oCadCOMObject;
            xCADMaster = CADMaster;
            xCADSlave = xCADMaster.CADSlave;
            xCoordinateSystems = new CADCoordinateSystems(this);
			xType = UNICAD_OBJECT_TYPE.uPART;

			// The model collection starts empty. CADPartModel adds itself to it when it is
			// constructed, so models must be created with this document as their parent.
			xModels = new AlleVia.SMAP.Base.Unicad.CADPartObjects(this, UNICAD_OBJECT_TYPE.MODEL);
		}

		#endregion



		#region public methods

		/// <summary>
		/// Deletes the selected object of the active model in the top-level document.
		/// </summary>
		public void SelectSetDelete()
		{
			xCADSlave.SelectSetDelete(xCADObject);
		}

		/// <summary>
		/// Saves the top-level document.
		/// </summary>
		/// <returns>If save was successful then it returns true.</returns>
		public override bool Save(bool bWarnings = false)
		{	
            return CADSlave.SaveDocument(xCADObject, bWarnings);
		}

		/// <summary>
		/// Saves the top-level document, using a new name. The new name argument should be the complete path name of the new top-level document.
		/// </summary>
		/// <param name="NewName">A string indicating the path of the new top-level document.</param>
		public override bool SaveAs(string NewName, bool bWarnings = false )
		{
			// Clears the cached name so that the next Name read picks up the new path from the
			// host.
			xName = "";
            return CADSlave.SaveDocumentAs(xCADObject, NewName, bWarnings);
		}

		/// <summary>
		/// Saves a copy of the top-level document, using a new name.
		/// The new name argument should be the complete path name of the new top-level document.
		/// </summary>
		/// <param name="NewName">A string indicating the path of the new top-level document.</param>
		public override bool SaveCopyAs(string NewName, bool bWarnings = false )
		{
			// The cached name is cleared here too, so the next Name read asks the host again.
			xName = "";
            return CADSlave.SaveCopyAs(xCADObject, NewName, bWarnings);
		}

		/// <summary>
		/// Call this method to close a document.
		/// </summary>
		public override void Close(bool bDisplayWarnings = true)
		{
			// The document is taken out of the master's collection before the host closes it, so
			// the entry is dropped even if the host close throws.
			this.CADMaster.Documents.Remove(xCADObject);
			CADSlave.CloseTopLevelDocument(xCADObject, bDisplayWarnings, false);
		}

		public override bool ActivateWindow()
		{
			return CADSlave.TopLevelDocWindowActivate(xCADObject);
		}

        public override System.Drawing.Size WindowSize
        {
            get
            {
                return xCADSlave.GetDocumentWindowSize(xCADObject);
            }
            set
            {
                xCADSlave.SetDocumentWindowSize(xCADObject, value);
            }
        }

        public override System.Drawing.Point WindowPosition
        {
            get
            {
                return xCADSlave.GetDocumentWindowPosition(xCADObject);
            }
            set
            {
                xCADSlave.SetDocumentWindowPosition(xCADObject, value);
            }
        }

        public override short WindowState
        {
            get
            {
                return xCADSlave.GetDocumentWindowState(xCADObject);
            }
            set
            {
                xCADSlave.SetDocumentWindowState(xCADObject, value);
            }
        }

        /// <summary>
        /// Setting reference-plane visibility does nothing for part documents.
        /// </summary>
        public override bool RefPlanesVisible { set { } }
	    #endregion
	}
} // namespace AlleVia.SMAP.Base.Unicad
