/*
 * Wraps one occurrence inside an assembly. The host object is kept in xCADObject, the parent
 * assembly in Parent and the owning top-level assembly in TopLevelDoc. TopLevelDoc must be set
 * before the window, face-style, Simplified, Transfer or Replace members are used. Most members
 * pass either the host object or the GetObjectPath path to CADSlave. The parent's
 * CADSubOccurrences keys each wrapper by its reference key, so Transfer and Replace follow one
 * sequence: remove the wrapper under its old key, let the host act, reset it with
 * BaseInitialization, store the new host object, and add it back under the new key. If the host
 * fails, the wrapper is re-added under the old key.
 */
#pragma warning disable 1591

using System;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic;
using AlleVia.SMAP.Base.Streams;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Unicad;


namespace AlleVia.SMAP.Base.Unicad
{
	// ======================================================================
	// CADOccurrence
	// ======================================================================/
	public class CADOccurrence : CADAsmDocumentBase
	{
		// Private fields
		protected CADAsmDocument xoTLD;									// Top level document
		/// <summary>
		/// uc_OCC_none means the type has not been fetched yet. If the host itself answers
		/// uc_OCC_none, OccurrenceType asks again on every read.
		/// </summary>
		protected UNICAD_CAD_OCC_TYPE xOccurrenceType = UNICAD_CAD_OCC_TYPE.uc_OCC_none; // to hold de occurrence type
		/// <summary>
		/// When non-empty, CADRefKeyString computes the key from this array instead of from the
		/// host object.
		/// </summary>
		protected Array xaRefKey;
		/// <summary>
		/// An empty string means the key has not been computed yet; BaseInitialization resets it to
		/// empty so the key is computed again for a new host object.
		/// </summary>
		protected string xsRefKey = "";									// the reference key of the occurrence


		// Constructor
		public CADOccurrence(CADAsmDocumentBase oParent, Object CADObject) : base (oParent.CADMaster, CADObject)
		{
			// The base constructor receives only CADMaster and the host object, so the parent is
			// assigned afterwards.
			xType = UNICAD_OBJECT_TYPE.OCCURRENCE;
			xParent = oParent;
		}


		//Properties


		//------------------------------------------------------------------
		// Property IsGrounded - read only
		//------------------------------------------------------------------
		public bool IsGrounded
		{
			get
			{
				return xCADSlave.ASM_IsOccurrenceGrounded(CADObject);
			}
		}


		public bool IsFromActiveDocument
		{
			get
			{
				// The comparison ignores case and checks the immediate parent assembly, not
				// TopLevelDoc. An occurrence inside a subassembly is therefore from the active
				// document only when that subassembly is itself the active document.
				return (string.Compare(this.CADMaster.ActiveDocument.FullName, ((CADDocumentBase)this.Parent).FullName, true) == 0);
			}
		}


		//------------------------------------------------------------------
		// Property Locatable
		//------------------------------------------------------------------
		public bool Locatable
		{
			get
			{
				return xCADSlave.ASM_GetOccurrenceLocatable(CADObject);
			}
			set
			{
				xCADSlave.ASM_SetOccurrenceLocatable(CADObject, value);
			}
		}


		//------------------------------------------------------------------
		// Property Index
		// Description:	A pure (parallel) CAD objet to the occurrences' collection
		// of CAD Application. A Subsequent call to Document.Occurrences[i]
		// could result in a different occurrence because the index doesn't
		// relate to this CADOccurrence class.
		//------------------------------------------------------------------
		public Int32 Index
		{
			get
			{
				// The position is asked from the host on every read. It can change after other
				// occurrences are added or deleted.
				return xCADSlave.ASM_GetOccurrenceIndex(Parent.CADObject, xCADObject);
			}
		}


		//------------------------------------------------------------------
		// Property Simplified
		//------------------------------------------------------------------
		public bool Simplified
		{
			set
			{
				bool TLDEventsEnabled;
				Collection cOccs;

				// Changing the design state disturbs the host selection. The top-level document's
				// event flag is saved and switched off so the intermediate selection changes are
				// not re-raised. The current selection, with parts included and only visible
				// items, is captured and then restored with bReplace true. Finally the flag is put
				// back.
				TLDEventsEnabled = TopLevelDoc.EventsHandling;
				TopLevelDoc.EventsHandling = false;

				cOccs = TopLevelDoc.SelectSet.GetAll(false, true);
				xCADSlave.ASM_SetOccurrenceDesign(CADObject, value);
				TopLevelDoc.SelectSetAddCollection(cOccs, true);

				TopLevelDoc.EventsHandling = TLDEventsEnabled;
			}
			get
			{
				// The getter identifies the occurrence by its object path, while the setter passes
				// the host object.
				return xCADSlave.ASM_GetOccurrenceDesign(GetObjectPath());
			}
		}


		//------------------------------------------------------------------
		// Property WindowSize - Use the parent classes properties for this.
		//------------------------------------------------------------------
		public override System.Drawing.Size WindowSize
		{
			get
			{
				// An occurrence has no window of its own, so all three window properties act on
				// the top-level document's window.
				return xCADSlave.GetDocumentWindowSize(TopLevelDoc.CADObject);
			}
			set
			{
				xCADSlave.SetDocumentWindowSize(TopLevelDoc.CADObject, value);
			}
		}


		//------------------------------------------------------------------
		// Property WindowPosition - Use the parent classes properties for this.
		//------------------------------------------------------------------
		public override System.Drawing.Point WindowPosition
		{
			get
			{
				return xCADSlave.GetDocumentWindowPosition(TopLevelDoc.CADObject);
			}
			set
			{
				xCADSlave.SetDocumentWindowPosition(TopLevelDoc.CADObject, value);
			}
		}


		//------------------------------------------------------------------
		// Property WindowState - Use the parent classes properties for this.
		//------------------------------------------------------------------
		public override short WindowState
		{
			set
			{
				xCADSlave.SetDocumentWindowState(TopLevelDoc.CADObject, value);
			}
			get
			{
				return xCADSlave.GetDocumentWindowState(TopLevelDoc.CADObject);
			}
		}


		//------------------------------------------------------------------
		// Property CADRefKeyString - Read only
		//------------------------------------------------------------------
		public string CADRefKeyString
		{
			get
			{
				try
				{

					// The key is cached after the first successful read. An empty answer from the
					// host leaves the cache empty, so the next read asks the host again.
					if (xsRefKey.Length == 0)
					{
						if (xaRefKey != null && xaRefKey.Length > 0)
						{
							xsRefKey = xCADSlave.ASM_GetOccurrenceReferenceKey(xaRefKey);
						}
						else
						{
							xsRefKey = xCADSlave.ASM_GetOccurrenceReferenceKey(xCADObject);
						}
					}

					return xsRefKey;

				}
				catch(Exception Error)
				{
					// A failure returns an empty string and leaves the cache unset.
					return "";
				}
			}
		}


		//------------------------------------------------------------------
		// Property OccurrenceType - Read only
		//------------------------------------------------------------------
		public UNICAD_CAD_OCC_TYPE OccurrenceType
		{
			get
			{
				try
				{
					// The type is fetched once and is not cleared by BaseInitialization, so it
					// survives Replace and Transfer.
					if (xOccurrenceType == UNICAD_CAD_OCC_TYPE.uc_OCC_none)
						xOccurrenceType = xCADSlave.ASM_GetOccurrenceType(xCADObject);

					return xOccurrenceType;
				}
				catch (Exception Error)
				{
					return UNICAD_CAD_OCC_TYPE.uc_OCC_none;
				}
			}
		}

		//------------------------------------------------------------------
		// Property Name - Overrided to retrive a name as unitcad does.
		//------------------------------------------------------------------
		public override string Name
		{
			get
			{
				// Unlike the document classes, this name is not cached in xName; each read goes to
				// the host.
				return CADSlave.ASM_GetOccurrenceName(xCADObject);
			}
		}


		//------------------------------------------------------------------
		// Property TopLevelDoc - is Top Level Document is a
		// Returns the assembly document object which own this occurrence
		//------------------------------------------------------------------
		public CADAsmDocument TopLevelDoc
		{
			set
			{
				// The setter only stores the reference; it does not check that this assembly
				// actually owns the occurrence.
				xoTLD = value;
			}
			get
			{
				return xoTLD;
			}
		}


		//------------------------------------------------------------------
		// Property Visible
		//------------------------------------------------------------------
		public bool Visible
		{
			set
			{
				CADSlave.ASM_SetOccurrenceVisibility(xCADObject, value);
			}
			get
			{
				return CADSlave.ASM_GetOccurrenceVisibility(xCADObject);
			}
		}


		//------------------------------------------------------------------
		// Property Activate
		// Description: Activates or Desactivates the occurrence
		//------------------------------------------------------------------
		public bool Activate
		{
			set
			{
				// Write-only; the value is passed straight to the host, which activates or
				// deactivates the occurrence.
				CADSlave.ASM_ActivateOccurrence(CADObject, value);
			}
		}


		//------------------------------------------------------------------
		// Property Dirty
		//------------------------------------------------------------------
		public override bool Dirty
		{
			set
			{
				// The occurrence's dirty state lives only in this field and is not sent to the
				// host. The SetFaceStyle overloads set it together with TopLevelDoc.Dirty, and
				// BaseInitialization resets it to false.
				xDirty = value;
			}
			get
			{
				return xDirty;
			}
		}


		//============================================================================================
		// Public procedures and functions
		//============================================================================================

		// SetMaterial
		public bool SetMaterial (string sMaterial, string sMaterialLib, bool bComputePhProps)
		{
			return xCADSlave.ASM_SetOccurrenceMaterial(this.GetObjectPath(), sMaterial, sMaterialLib, bComputePhProps);
		}

		// DeleteUndo
		public override void DeleteUndo()
		{
		}


		// GetTubeObject - For those geometric reasons may return a object (not ASM_TubeP or IExchangetube) or null
		// This obj has to be explicity made. In C++ it may looks like this:

		//	ASM_TubeP objTube;
		//	objTube(GetTubeObject());
		//
		//	ASM_ConstructionGsP nGirder
		//	nGirder(objTube->getParentGsTubeP());

		public object GetTubeObject()
		{
			// Returns the raw host object or null; any conversion to a specific host type is up to
			// the caller.
			return xCADSlave.ASM_GetOccurrenceTubeObject(xCADObject);
		}


		//------------------------------------------------------------------
		// Method: Rename
		// Description:
		// Returns:		scUniqueName (casual name)
		//------------------------------------------------------------------
		public string Rename(string sNewNameWithoutSuffix)
		{
			// Returns the unique name chosen by the host, which may differ from the requested base
			// name.
			return xCADSlave.ASM_RenameOccurrence(xCADObject, sNewNameWithoutSuffix);
		}


		//------------------------------------------------------------------
		// Method: ActivateWindow()
		//------------------------------------------------------------------
		public override bool ActivateWindow()
		{
			// Activates the window of the top-level document, since the occurrence has no window
			// of its own.
			return CADSlave.TopLevelDocWindowActivate(TopLevelDoc.CADObject);
		}


		// Close, does nothing because is not a top level document nor a document.
		public override void Close(bool bWarnings = true)
		{
		}


		//SetFaceStyle
		public bool SetFaceStyle(Int32 FaceStyleIndex)	// FaceStyle index is 1-based
		{
			// An empty style name tells the host to select the style by its 1-based index.
			bool bResult = false;
			try {
				bResult = CADSlave.ASM_SetOccurrenceFaceStyle(this.GetObjectPath(), "", FaceStyleIndex);
			}
			catch {
				bResult = false;
			}	
			// Both dirty flags are set whether or not the host call succeeded.
			Dirty = true;
			TopLevelDoc.Dirty = true;
			return bResult;
		}


		//SetFaceStyle
		public bool SetFaceStyle(string FaceStyleName)
		{
			try {
				// Selects by name, with index 0; the finally block marks both documents dirty on
				// success and on failure.
				return CADSlave.ASM_SetOccurrenceFaceStyle(this.GetObjectPath(), FaceStyleName, 0);
			}
			catch {
				return false;
			} finally {
				Dirty = true;
				TopLevelDoc.Dirty = true;
			}
		}


	//SetFaceStyle
	public bool SetFaceStyle(double R, double G, double B, double Transparency)
	{
		try {
				// Sets the face style directly from red, green, blue and transparency values; the
				// final true is passed to the host as given.
				return CADSlave.ASM_SetOccurrenceFaceStyle(this.GetObjectPath(), R, G, B, Transparency, true);
		   	}
		catch {
				return false;
			} finally {
				Dirty = true;
				TopLevelDoc.Dirty = true;
			}
	}



	//GetFaceStyle
	public bool GetFaceStyle(ref double R, ref double G, ref double B, ref double Transparency)
	{
		try{
				return CADSlave.ASM_GetOccurrenceFaceStyle(this.GetObjectPath(), ref R, ref G, ref B, ref Transparency);
		   	}
		catch {
				return false;
			} finally {
				Dirty = true;
				TopLevelDoc.Dirty = true;
			}
	}

	//GetFaceStyleName
	public string GetFaceStyleName() {
        // This overload of ASM_GetOccurrenceFaceStyle fills in a name and an integer; only the
        // name is returned.
        try {
            string name = "";
            int i = 0;
            CADSlave.ASM_GetOccurrenceFaceStyle(this.GetObjectPath(), ref name, ref i);
            return name;
        }
        catch {
            // Any failure is reported as an empty name.
            return "";
        }
    }


		//------------------------------------------------------------------
		// GroundMe - Passes a occurrence as grounded occurrence.
		// In SMAP all the occurrences are grounded.
		//------------------------------------------------------------------
		public bool GroundMe(bool bDeleteOthers = true)
		{
			// With bDeleteOthers left at its default of true, that value is passed on with the
			// grounding request.
			return CADSlave.ASM_GroundOccurrence(CADObject, bDeleteOthers);
		}


		//------------------------------------------------------------------
		// Delete
		//------------------------------------------------------------------
		public void Delete(bool bAllWithSameFile = false)
		{
			int i;

			// Lower-cased so that the same-file test in the loop below ignores case.
			string sFullName = FullName.ToLower();


			// Without a parent, nothing is removed from the host, but the top-level document is
			// still marked dirty and CADMaster is still notified.
			if (Parent != null)
			{
				CADAsmDocumentBase oParent = (CADAsmDocumentBase)Parent;

				if (bAllWithSameFile)
				{
					// The loop walks from the host's count down to 1, so deleting index i does not
					// shift the indexes still to be visited. For example, with three occurrences
					// where 1 and 3 share the file: i=3 is deleted, i=2 is skipped, i=1 is
					// deleted. This occurrence itself is among the matches.
					for (i = oParent.Occurrences.RealCount; i >= 1; i--)
					{
						if (oParent.Occurrences[i].FullName.ToLower().Equals(sFullName))
						{
							oParent.Occurrences[i].Delete();
						}
					}
				}
				else
				{
					// The dictionary key is computed from the host object, so the entry must be
					// removed before the host deletes the occurrence; the delete call takes
					// xCADObject by ref.
					oParent.Occurrences.Remove(xCADObject);
					CADSlave.ASM_DeleteOccurrence(ref xCADObject);
				}
				xCADObject = null;
			}

			try
			{
				// An exception here, for instance with TopLevelDoc unset, is ignored so that
				// CADMaster is still told about the deletion.
				TopLevelDoc.Dirty = true;
			}
			catch
			{
			}

			try
			{
				xCADMaster.OnDelete(this);
			}
			catch
			{
			}
		}

		//------------------------------------------------------------------
		// DeleteAllRelations - Deletes all the relations of this occurrence.
		//------------------------------------------------------------------
		public bool DeleteAllRelations(bool bLetGroundAlive)
		{
			return xCADSlave.ASM_DeleteAllRelations(xCADObject, bLetGroundAlive);
		}


		//------------------------------------------------------------------
		// DeleteGroundRelation - delete ground relation of this occurrence.
		//------------------------------------------------------------------
		public bool DeleteGroundRelation()
		{
			return xCADSlave.ASM_DeleteGroundRelation(xCADObject);
		}


		//------------------------------------------------------------------
		// GetRelationsCount - Retrieve the number of relations of this occurrence
		//------------------------------------------------------------------
		public int GetRelationsCount()
		{
			// Relation indexes used by the methods below are passed to the host unchanged; this
			// count comes from the host on each call.
			return xCADSlave.ASM_Relations3DCount(CADObject);
		}


		//------------------------------------------------------------------
		// DeleteRelation - delete the relation given
		//------------------------------------------------------------------
		public bool DeleteRelation(int Index)
		{
			return xCADSlave.ASM_DeleteRelation(xCADObject, Index);
		}


		//------------------------------------------------------------------
		// SupressRelation
		//------------------------------------------------------------------
		public void SupressRelation(int Index, bool Value)
		{
			xCADSlave.ASM_SetRelationSupressStatus(xCADObject, Index, Value);
		}


		//------------------------------------------------------------------
		// GetRelationSupressStatus
		//------------------------------------------------------------------
		public bool GetRelationSupressStatus(int Index)
		{
			return xCADSlave.ASM_GetRelationSupressStatus(CADObject, Index);
		}


		//------------------------------------------------------------------
		// Method: Transfer
		// Description: Transfer occurrence from its parent assembly to the top
		//              level document, if 'oParentAssembly' param is not given.
		//------------------------------------------------------------------
		public bool Transfer(CADAsmDocumentBase oParentAssembly = null)
		{
			// Holds the old parent's collection so the wrapper can be put back there if the move
			// does not happen.
			CADSubOccurrences oOldOccs = null;
			try
			{
				bool bTransfered = false;
				CADAsmDocumentBase oParent = null;

				// An occurrence already directly under the top-level document returns true without
				// a host call, even when oParentAssembly names another assembly.
				if ((object)this.Parent == (object)TopLevelDoc)
					return true;

				// Removed under its current key before the host moves it, since the host may hand
				// back a new object.
				((CADAsmDocumentBase)this.Parent).Occurrences.Remove(this.CADObject);
				oOldOccs = ((CADAsmDocumentBase)this.Parent).Occurrences;

				if (oParentAssembly == null)
				{
					oParent = this.TopLevelDoc;
					// A property cannot be passed by ref, so a local carries the host object. The
					// host may hand back a different object in it.
					object oTX = this.CADObject;
					// A null target asks the host to move the occurrence to the top-level
					// document.
					bTransfered = CADSlave.ASM_TransferOccurrence(this.TopLevelDoc.CADObject, ref oTX, null);
					this.CADObject = oTX;
				}
				else
				{
					oParent = oParentAssembly;
					object oTX = this.CADObject;
					bTransfered = CADSlave.ASM_TransferOccurrence(this.TopLevelDoc.CADObject, ref oTX, oParent.CADObject);
					this.CADObject = oTX;
				}

				if (bTransfered)
				{
					// Clearing this stops the fallback at the end of the method from re-adding the
					// wrapper to its old parent.
					oOldOccs = null;
					// BaseInitialization drops the cached names, key and child collections and
					// also nulls xCADObject, so the object returned by the transfer is not kept.
					this.BaseInitialization();

					// The moved occurrence is taken to be the last one in its new parent. For
					// example, a parent that had 4 occurrences now reports 5, and index 5 is read.
					this.xCADObject = CADSlave.ASM_GetOccurrenceByIndex(oParent.CADObject, oParent.Occurrences.RealCount);
					// Add keys the wrapper by its freshly computed reference key and sets Parent
					// to the new assembly.
					oParent.Occurrences.Add(this);

					return true;
				}
			}
			catch (Exception ex)
			{
			}

			// Reached when the host reports failure or an exception is thrown before the move
			// completes; the wrapper goes back into its old parent's table.
			if (oOldOccs != null)
				oOldOccs.Add(this);
			return false;
		}


		//------------------------------------------------------------------
		// Replace
		//------------------------------------------------------------------
		public bool Replace(string NewFileName, bool bAll, bool bPreferAlreadyOpenedDoc, ref UNICAD_ADD_DOCUMENT_ERRORS err)
		{
			// The file name is resolved through FileServer before any occurrence is touched.
			NewFileName = FileServer.GetCADPath(NewFileName, FileServer.CAD_ACTION.CAD_ACT_TRYCSFILE);

			CADOccurrence oCurrOcc = null;
			object oNewOccObj = null;
			string sFullName = null;
			int i = 0;
			bool bAnyReplaced = false;

			CADSubOccurrences oParentOccs = null;

			try
			{
				oParentOccs = ((CADAsmDocumentBase)Parent).Occurrences;

				if (bAll)
				{
					// With bAll, every sibling whose FullName matches exactly is replaced. This
					// comparison is case-sensitive, unlike Delete's. The walk runs from the
					// highest index down.
					sFullName = FullName;
					i = oParentOccs.RealCount;

					while (i >= 1)
					{
						oCurrOcc = oParentOccs[i];
						if (Strings.StrComp(oCurrOcc.FullName, sFullName, Microsoft.VisualBasic.Constants.vbBinaryCompare) == 0)
						{
							// Removed under the old key before the host swaps the object, since
							// the key is derived from the host object.
							oParentOccs.Remove(oCurrOcc.xCADObject);

							oNewOccObj = CADSlave.ASM_ReplaceOccurrence(oCurrOcc.xCADObject, NewFileName, bAll, bPreferAlreadyOpenedDoc, err);
							if (oNewOccObj == null)
							{
								// Returns at once; occurrences already replaced stay replaced,
								// so the change is still reported.
								oParentOccs.Add(oCurrOcc);
								// If an earlier sibling was already replaced, the document is
								// marked dirty and CADMaster notified before returning false.
								if (bAnyReplaced)
								{
									this.TopLevelDoc.Dirty = true;
									this.xCADMaster.OnReplace(this);
								}
								return false;
							}

							// BaseInitialization nulls xCADObject, so the new host object must be
							// assigned after it.
							oCurrOcc.BaseInitialization();
							oCurrOcc.xCADObject = oNewOccObj;

							oParentOccs.Add(oCurrOcc);
							bAnyReplaced = true;
						}
						i -= 1;
					}
				}
				else
				{
					// Single replacement: same remove, replace, reset and re-add sequence, applied
					// only to this occurrence.
					oParentOccs.Remove(xCADObject);

					oNewOccObj = CADSlave.ASM_ReplaceOccurrence(xCADObject, NewFileName, bAll, bPreferAlreadyOpenedDoc, err);
					if (oNewOccObj == null)
					{
						oParentOccs.Add(this);
						return false;
					}

					this.BaseInitialization();
					this.xCADObject = oNewOccObj;

					oParentOccs.Add(this);
				}

				// Reached after at least one successful replacement, or when bAll finds no match.
				this.TopLevelDoc.Dirty = true;
				this.xCADMaster.OnReplace(this);

				return true;
			}
			catch (Exception ex)
			{
				return false;
			}

		}


		//------------------------------------------------------------------
		// BaseInitialization
		//------------------------------------------------------------------
		internal void BaseInitialization()
		{
			// Fresh child collections and cleared caches stop data from the previous host object
			// from being reused. Callers must assign xCADObject afterwards. xOccurrenceType is not
			// reset here.
			xCoordinateSystems = new CADCoordinateSystems(this);
			xOccurrences = new CADSubOccurrences(this);
			xDirty = false;
			xFullName = "";
			xName = "";
			xCSStream = null;
			xCADObject = null;
			xsRefKey = "";
		}

		//------------------------------------------------------------------
		// AddToSelectSet
		//------------------------------------------------------------------
		public bool AddToSelectSet(bool bReplace = false)
		{
			// The occurrence is identified to the host by its object path; bReplace is passed on
			// unchanged.
			return CADSlave.ASM_SelectSetAddOccurrence(GetObjectPath(), bReplace);
		}


		//------------------------------------------------------------------
		// RemoveFromSelectSet
		//------------------------------------------------------------------
		public void RemoveFromSelectSet()
		{
			CADSlave.ASM_SelectSetRemoveOccurrence(GetObjectPath());
		}


		//------------------------------------------------------------------
		// Fit
		//------------------------------------------------------------------
		public bool Fit()
		{
			try
			{
				CADOccurrence oOccurrence = null;
				oOccurrence = this;
				// Returns false when building the path or fitting throws.
				return CADSlave.ASM_FitOccurrence(oOccurrence.GetObjectPath());
			}
			catch
			{
				return false;
			}
		}

	}
}
