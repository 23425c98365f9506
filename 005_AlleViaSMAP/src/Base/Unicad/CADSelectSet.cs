/*
 * Reads and changes the host's selection for one document without caching anything. Count, items
 * and lists are asked from CADSlave on every call. Each selected item comes back as an object
 * path, which CADMaster turns into a wrapper object. Add and RemoveItem choose an action by
 * wrapper type: occurrences use their own select-set methods, and coordinate systems (Add only) go
 * through SelectSetAddObject. Other types are ignored without error.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using Microsoft.VisualBasic;
using AlleVia.SMAP.Base.Unicad;


namespace AlleVia.SMAP.Base.Unicad
{
	public class CADSelectSet
	{

		// Data fields
		protected CADDocumentBase xParent;


		//  ----------------------------------------
		//  CONSTRUCTORs
		//  ----------------------------------------
		public CADSelectSet(CADDocumentBase Parent)
		{
			xParent = Parent;
		}

		
		//  ----------------------------------------
		//  Properties
		//  ----------------------------------------
		public object this[int index, bool bIgnoreParts = false, bool bOnlyVisible = true]
		{
			get
			{
				// The index goes straight to the host; GetOccurrences treats it as 1-based. By
				// default parts are included and only visible items are returned.
				return xParent.CADMaster.GetCADObjectByUsingCOMObjectPath(xParent.CADSlave.SelectSetGetItem(xParent.CADObject, index, bIgnoreParts, bOnlyVisible));
			}
		}

		public CADDocumentBase Parent
		{
			get
			{
				return xParent;
			}
		}
		
		//------------------------------------------------------------------
		// Property Count
		//------------------------------------------------------------------
		public int Count
		{
			get
			{
				// The count comes from the host without the part or visibility filters the indexer
				// accepts.
				return xParent.CADSlave.SelectSetCount(xParent.CADObject);
			}
		}

		//------------------------------------------------------------------
		// Method: Add
		// Description: To add an element into SelectSet. In this case the 2nd param
		//              only is checked if current CADObject is of CADOccurrence type
		//              (see documentation about bReplace param content)
		//------------------------------------------------------------------
		public Int32 Add(Object Item, bool bReplace = false)
		{
			// Always returns 0, whatever happened. Coordinate systems are added by their host
			// object, with null for the second argument.
			if (Item is CADOccurrence)
			{
				((CADOccurrence)Item).AddToSelectSet(bReplace);
			}
			else if (Item is CADCoordinateSystem)
			{
				((CADCoordinateSystem)Item).ParentDoc.CADSlave.SelectSetAddObject(((CADCoordinateSystem)Item).ParentDoc.CADObject, null, ((CADCoordinateSystem)Item).CADObject, bReplace);
			}
			
			return 0;
		}


		//------------------------------------------------------------------
		// Method: RemoveAll
		// Description: remove all SelectSet items
		//------------------------------------------------------------------
		public bool  RemoveAll()
		{
			// Always returns true; clearing is left to the parent document.
			xParent.SelectSetClear();
			return true;
		}



		//------------------------------------------------------------------
		// Method: RemoveItem
		// Description: Remove one elemenent from the SelectSet object, by its name
		//------------------------------------------------------------------
		public bool  RemoveItem(Object Item)
		{
			// Only occurrences are removed; any other item is ignored and true is still returned.
			if (Item is CADOccurrence)
			{
				((CADOccurrence)Item).RemoveFromSelectSet();
			}
			else
			{
			}
			
			return true;
		}

		//------------------------------------------------------------------
		// Method: GetAll
		//------------------------------------------------------------------
		public Collection GetAll(bool bIgnoreParts = false, bool bOnlyVisible = true)
		{
			Collection cSSet = null;

			try
			{
				cSSet = new Collection();

				// The host returns one path, as an ArrayList, per selected item.
				List< ArrayList > l_arrPathes = xParent.CADSlave.SelectSetGetAllItems((object)xParent.CADObject, bIgnoreParts, bOnlyVisible);
				object ObjItem = null;

				foreach (ArrayList arrItemPath in l_arrPathes)
				{
					ObjItem = xParent.CADMaster.GetCADObjectByUsingCOMObjectPath(arrItemPath);
					// Paths that CADMaster cannot resolve are dropped, so the collection may be
					// shorter than the host selection.
					if (ObjItem != null)
						cSSet.Add(ObjItem);
				}
			}
			catch (Exception ex)
			{
				// On any failure the result is null rather than an empty collection, so callers
				// must check for null.
				return null;
			}

			return cSSet;
		}

		public List < CADOccurrence > GetOccurrences(bool activeDocumentOnly = true)
		{
			List < CADOccurrence > returnLis = new List<CADOccurrence>();
			// The selection is read through Parent.SelectSet, and its Count is re-evaluated on
			// each pass of the 1-based loop.
			for (var i = 1; i <= Parent.SelectSet.Count; i++)
			{
				object oCurrSSItem = Parent.SelectSet[i];

				if (typeof(CADOccurrence).IsInstanceOfType(oCurrSSItem))
				{
					CADOccurrence oCurrOcc = (CADOccurrence)oCurrSSItem;

					// With activeDocumentOnly true, only occurrences whose immediate parent
					// assembly is the active document are kept.
					if (activeDocumentOnly == false || oCurrOcc.IsFromActiveDocument)
						returnLis.Add(oCurrOcc);
				}
			}
			return returnLis;
		}
	}
}
