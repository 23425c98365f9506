/*
 * Wraps a top-level assembly document of the host CAD application and sends name, dirty state,
 * window geometry and selection calls to CADSlave along with the stored CAD object. Host events
 * reach subscribers only after EventsHandling is set to true. That setter attaches private
 * handlers that re-raise SelectSetChanged for every notification, and BeforeDelete only when the
 * sender's full name and name match this document. The selection methods turn CADOccurrence
 * wrappers into object paths or CAD objects before handing whole collections to CADSlave.
 * AddOccurrenceByGUI always works on the document that is active in CADMaster, which need not be
 * this one.
 */
#pragma warning disable 1591

using System;
using Microsoft.VisualBasic;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Unicad;
using AlleVia.SMAP.Base.Streams;


namespace AlleVia.SMAP.Base.Unicad
{
	//===========================================================================
	// CADAsmDocument
	//===========================================================================

	public class CADAsmDocument : CADAsmDocumentBase
	{

		// Handling events
		public event SelectSetChangedEventHandler SelectSetChanged;
		/// <summary>
		/// Subscribers receive only the document itself; SelectSetChangedHandler always passes
		/// this.
		/// </summary>
		public delegate void SelectSetChangedEventHandler(CADDocumentBase Sender);
		public event BeforeDeleteEventHandler BeforeDelete;
		/// <summary>
		/// Subscribers receive the name and type of the object about to be deleted, as reported by
		/// the host.
		/// </summary>
		public delegate void BeforeDeleteEventHandler(CADDocumentBase Sender, string sObject, UNICAD_OBJECT_TYPE ObjType);
		public event BeforeFeatureEditEventHandler BeforeFeatureEdit;
		public delegate void BeforeFeatureEditEventHandler(CADDocumentBase Sender, string sFeatureName, UNICAD_FEATURE_TYPE FeatureType);


		// Data fields
		protected bool xbEventsAllowed;


		//  ----------------------------------------
		//  CONSTRUCTORs
		//  ----------------------------------------

		internal CADAsmDocument(CADMaster oCADMaster, object CADObject) : base(oCADMaster, CADObject)
		{
			// AddOccurrenceByGUI compares the active document's Type against this value before
			// adding anything.
			xType = UNICAD_OBJECT_TYPE.UOT_ASSEMBLY;
		}


		// Properties

		//------------------------------------------------------------------
		// Property Name - read only
		//------------------------------------------------------------------
		public override string Name
		{
			get
			{
				// The name is read from the host on every call and written into the cached xName,
				// so a rename made in the host is seen at once.
				xName = CADSlave.GetDocumentName(xCADObject);
				return xName;
			}
		}


		//------------------------------------------------------------------
		// Property Dirty
		//------------------------------------------------------------------
		public override bool Dirty
		{
			set
			{
				// The dirty state is held by the host, not in a field; CADOccurrence overrides
				// this with a local flag instead.
				xCADSlave.SetDocumentDirtyState(xCADObject, value);
			}
			get
			{
				return xCADSlave.GetDocumentDirtyState(this.xCADObject);
			}
		}


		//------------------------------------------------------------------
		// Property WindowSize
		//------------------------------------------------------------------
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


		//------------------------------------------------------------------
		// Property WindowPosition
		//------------------------------------------------------------------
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


		//------------------------------------------------------------------
		// Property WindowState
		//------------------------------------------------------------------
		public override short WindowState
		{
			set
			{
				xCADSlave.SetDocumentWindowState(xCADObject, value);
			}

			get
			{
				return xCADSlave.GetDocumentWindowState(xCADObject);
			}
		}

		//------------------------------------------------------------------
		// Property EventsHandling
		//------------------------------------------------------------------
		public virtual bool EventsHandling
		{
			set
			{
				if (value)
				{
					// Subscribing is skipped when events are already enabled. The -= before each
					// += leaves exactly one subscription even if the handler was attached earlier.
					if (!xbEventsAllowed)
					{
						CADSlave.SelectSetChanged -= new AlleVia.SMAP.Base.Unicad.SelectSetChangedEventHandler (SelectSetChangedHandler);
						CADSlave.SelectSetChanged += new AlleVia.SMAP.Base.Unicad.SelectSetChangedEventHandler (SelectSetChangedHandler);
						CADSlave.BeforeDelete -= new AlleVia.SMAP.Base.Unicad.BeforeDeleteEventHandler (BeforeDeleteHandler);
						CADSlave.BeforeDelete += new AlleVia.SMAP.Base.Unicad.BeforeDeleteEventHandler (BeforeDeleteHandler);
					}
				}
				else
				{
					// Disabling always detaches both handlers; removing a delegate that is not
					// attached does nothing for a .NET event.
					CADSlave.SelectSetChanged -= new AlleVia.SMAP.Base.Unicad.SelectSetChangedEventHandler (SelectSetChangedHandler);
					CADSlave.BeforeDelete -= new AlleVia.SMAP.Base.Unicad.BeforeDeleteEventHandler (BeforeDeleteHandler);
				}
				// The flag is stored last so that a caller such as CADOccurrence.Simplified can
				// read it, switch events off and later restore the earlier value.
				xbEventsAllowed = value;
			}
			get
			{
				return xbEventsAllowed;
			}
		}


		//  ----------------------------------------
		//  Public procedures and functions
		//  ----------------------------------------

		//------------------------------------------------------------------
		// Method: UpdatePathfinder
		//------------------------------------------------------------------
		public void UpdatePathfinder()
		{
			CADSlave.ASM_UpdatePathfinder(xCADObject);
		}


		//------------------------------------------------------------------
		// Method: SelectSetDelete
		//------------------------------------------------------------------
		public void SelectSetDelete()
		{
			CADSlave.SelectSetDelete(xCADObject);
		}


		//------------------------------------------------------------------
		// Method: SelectSetAddCollection
		// Description: Useful for VB because SafeArray can not be handled properly.
		//------------------------------------------------------------------
		public void SelectSetAddCollection(Microsoft.VisualBasic.Collection cOccurrences, bool bReplace = false)
		{
			CADOccurrence oCurrOcc = null;
			Collection cOccsPath = new Collection();

			try
			{
				foreach (object Obj in cOccurrences)
				{
					// An element that is not a CADOccurrence throws here and the call ends in the
					// empty catch, so the host selection is left unchanged.
					oCurrOcc = (CADOccurrence)Obj;
					cOccsPath.Add(oCurrOcc.GetObjectPath());
				}

				// To send a list (collection) to InteropComplemento is necessary to use a COM light object and
				// not intermediate CADSlave
				CADSlave.ASM_SelectSetAddOccObjectPathCollection(xCADObject, cOccsPath, bReplace);
			}
			catch (Exception ex)
			{
			}
		}


		/// <summary>
		/// Sends the occurrences' CAD objects rather than their object paths and skips null
		/// entries; a failure in the cast or in the host call is swallowed.
		/// </summary>
		public void SelectSetAddTopOccCollection(Collection cTopOccurrences, bool bReplace = false)
		{
			try
			{
				Collection c = new Collection();

				foreach (CADOccurrence Occ in cTopOccurrences)
				{
					if (Occ != null)
						c.Add(Occ.CADObject);
				}

				CADSlave.ASM_SelectSetAddTopOccCollection(xCADObject, c, bReplace);
			}
			catch (Exception ex)
			{
			}
		}



		//------------------------------------------------------------------
		// Method: Close
		//------------------------------------------------------------------
		public override void Close(bool bWarnings = true)
		{
			try
			{
				// The wrapper is taken out of CADMaster.Documents, keyed by its CAD object, before
				// the host closes the document. If the close throws, the wrapper has still been
				// removed.
				CADMaster.Documents.Remove(xCADObject);
				CADSlave.CloseTopLevelDocument(xCADObject, bWarnings);
			}
			catch (Exception ex)
			{
			}
		}


		//------------------------------------------------------------------
		// Method: ActivateWindow()
		//------------------------------------------------------------------
		public override bool  ActivateWindow()
		{
			return CADSlave.TopLevelDocWindowActivate(xCADObject);
		}


		//------------------------------------------------------------------
		// Method: AddOccurrenceByGUI
		//------------------------------------------------------------------
		public CADOccurrence AddOccurrenceByGUI(string OccFileName, bool bSimplified, bool bPreferOpenedDoc, ref UNICAD_ADD_DOCUMENT_ERRORS ErrCode)
		{
			try
			{
				object NewOcc = null;

				// The occurrence is added to the active document, so the call returns null without
				// reaching the host when that document is not an assembly.
				if (this.CADMaster.ActiveDocument.Type != UNICAD_OBJECT_TYPE.UOT_ASSEMBLY)
					return null;

				// Use InteropComplemento specific method to add a document with GUI, because the standard application object AddDocument method
				// does not allow to handle properly automatic windows and MFP upload at opening time
				NewOcc = xCADSlave.ASM_AddOccurrenceByGUI(this.CADMaster.ActiveDocument.CADObject, OccFileName, bPreferOpenedDoc, ref ErrCode);

				if (NewOcc != null)
				{
					CADOccurrence AddedOCC;

					// CADMaster turns the raw host occurrence into a CADOccurrence belonging to
					// the active document.
					AddedOCC = this.CADMaster.ASM_GetOccurrence((CADAsmDocumentBase)(object)this.CADMaster.ActiveDocument, NewOcc, "");

					if (AddedOCC != null)
					{
						// The requested design state is written back, simplified or not.
						AddedOCC.Simplified = bSimplified;

						return AddedOCC;
					}
				}

				return null;
			}
			catch (Exception ex)
			{
				// Any exception yields null; ErrCode keeps whatever value the host set before the
				// failure.
				return null;
			}
		}


		//  ----------------------------------------
		//  Local procedures and functions
		//  ----------------------------------------

		private void SelectSetChangedHandler()
		{
			// The null check lets the host notification pass when nobody has subscribed.
			if (SelectSetChanged != null)
				this.SelectSetChanged(this);
		}

		private void BeforeDeleteHandler(object Sender, string sObject, UNICAD_OBJECT_TYPE ObjType)
		{
			// CADSlave raises BeforeDelete for any document it reports on, so both the full name
			// and the name (re-read from the host) must match before the event is re-raised for
			// this document.
			if (xCADSlave.GetDocumentFullName(Sender) == FullName &&
				xCADSlave.GetDocumentName(Sender) == Name)
			{
				if (BeforeDelete != null)
					this.BeforeDelete(this, sObject, ObjType);
			}
		}

		private void BeforeFeatureEditHandler(object Sender, string sFeatureName, UNICAD_FEATURE_TYPE FeatureType)
		{
			// Feature edits are filtered the same way, by matching full name and name of the
			// sender.
			if (xCADSlave.GetDocumentFullName(Sender) == FullName &&
				xCADSlave.GetDocumentName(Sender) == Name)
			{
				if (BeforeFeatureEdit != null)
					this.BeforeFeatureEdit(this, sFeatureName, FeatureType);
			}
		}

	}
}
