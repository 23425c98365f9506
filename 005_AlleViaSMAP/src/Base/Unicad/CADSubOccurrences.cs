/*
 * Holds the CADOccurrence wrappers of one assembly in a DictionaryBase, keyed by each occurrence's
 * reference key string. The number and name indexers ask the host for the raw occurrence and pass
 * it to the object indexer, which gets the wrapper from CADMaster rather than from the table.
 * Every Remove overload derives the key from a host object, so it must run while the host still
 * knows the occurrence. RealCount comes from the host, not from the table.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using Microsoft.VisualBasic;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Unicad;


namespace AlleVia.SMAP.Base.Unicad
{
	public class CADSubOccurrences : DictionaryBase
	{
		// Data fields
		protected CADDocumentBase xParent;


		// Constructor
		internal CADSubOccurrences(CADDocumentBase oParent)
		{
			xParent = oParent;
		}


		public CADOccurrence this[Int32 Index]
		{
			get
			{
				try
				{
					// Any failure, including an index the host does not have, returns null.
					return (CADOccurrence)this[(object)xParent.CADSlave.ASM_GetOccurrenceByIndex(xParent.CADObject, Index)];
				}
				catch (Exception Error)
				{
					return null;
				}
			}
		}


		public CADOccurrence this[Object oCOMObject]
		{
			get
			{
				try
				{
					if (oCOMObject == null)
						return null;

					// The parent is cast to an assembly, so a non-assembly parent throws here and
					// the indexer returns null.
					return xParent.CADMaster.ASM_GetOccurrence((CADAsmDocumentBase)xParent, oCOMObject);
				}
				catch (Exception Error)
				{
					return null;
				}
			}
		}


		public CADOccurrence this[string sOccurrenceName]
		{
			get
			{
				try
				{
					return (CADOccurrence)this[(object)xParent.CADSlave.ASM_GetOccurrenceByName(xParent.CADObject, sOccurrenceName)];
				}
				catch (Exception Error)
				{
					return null;
				}
			}
		}


		internal CADOccurrence InnerHashTableItemByCADObject(object oCADObject)
		{
			// Looks up the table only; a key that is not present gives null.
			return (CADOccurrence)InnerHashtable[xParent.CADSlave.ASM_GetOccurrenceReferenceKey(oCADObject)];
		}


		internal CADOccurrence InnerHashTableItemByKey(string sKey)
		{
			DictionaryEntry oDic;
			
			oDic = new DictionaryEntry();

			// A linear scan that returns the first wrapper whose Key compares equal under
			// culture-aware string comparison.
			foreach (object currentOccurrence in InnerHashtable)
			{
				oDic = (DictionaryEntry)currentOccurrence;

				if (((CADOccurrence)oDic.Value).Key.CompareTo(sKey) == 0)
					return (CADOccurrence)oDic.Value;
			}

			return null;
		}


		// Properties


		//------------------------------------------------------------------
		// Property RealCount
		//------------------------------------------------------------------
		public int RealCount
		{
			get
			{
				try
				{
					// Any failure is reported as 0, which makes the callers' downward loops run no
					// passes.
					return xParent.CADSlave.ASM_GetDocumentOccurrencesCount(xParent.CADObject);
				}
				catch (Exception Error)
				{
					return 0;
				}
			}
		}


		//  ----------------------------------------
		//  Public procedures and functions
		//  ----------------------------------------

		public void Remove(object oCOMObject)
		{
			try
			{
				// Failures are swallowed, and removing a key that is not present does nothing.
				this.InnerHashtable.Remove(xParent.CADSlave.ASM_GetOccurrenceReferenceKey(oCOMObject));
			}
			catch (Exception Error)
			{
			
			}
		}


		public void Remove(string sOccurrenceName)
		{
			try
			{
				this.InnerHashtable.Remove(xParent.CADSlave.ASM_GetOccurrenceReferenceKey(xParent.CADSlave.ASM_GetOccurrenceByName(xParent.CADObject, sOccurrenceName)));
			}
			catch (Exception Error)
			{

			}
		}


		public void Remove(Int32 Index)
		{
			try
			{
				this.InnerHashtable.Remove(xParent.CADSlave.ASM_GetOccurrenceReferenceKey(xParent.CADSlave.ASM_GetOccurrenceByIndex(xParent.CADObject, Index)));
			}
			catch (Exception Error)
			{

			}
		}


		public bool ContainsKey(string sRefKey)
		{
			return (this.InnerHashtable.ContainsKey(sRefKey));
		}


		public void Add(CADOccurrence oOccurrence)
		{
			// The key is read through CADRefKeyString, which may ask the host. A duplicate key
			// throws from Hashtable.Add, and in that case Parent is not changed.
			InnerHashtable.Add(oOccurrence.CADRefKeyString, oOccurrence);
			oOccurrence.Parent = xParent; 
		}
	}
}
