using System;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Unicad;
using AlleVia.SMAP.Base.Streams;


namespace AlleVia.SMAP.Base.Unicad
{
	//===========================================================================
	// CADCoordinateSystem
	//===========================================================================

	public class CADCoordinateSystem : CS
	{
		// Data fields
		protected CADDocumentBase xParentDoc;


		//------------------------------------------------------------------
		// Constructor
		//------------------------------------------------------------------
		public CADCoordinateSystem()
		{
		}

		//------------------------------------------------------------------
		// Constructor
		//------------------------------------------------------------------
		internal CADCoordinateSystem(string sName, CADDocumentBase oParentDoc) : base(sName)
		{
			xParentDoc = oParentDoc;
			// Registers in the parent's stream; if the stream is missing the add fails silently
			// and the object stays unregistered.
			oParentDoc.CoordinateSystems.AddStreamCS(this);
		}


		//------------------------------------------------------------------
		// Constructor
		//------------------------------------------------------------------
		internal CADCoordinateSystem(CS oStreamCS, CADDocumentBase oParentDoc) : base(oStreamCS.FullName)
		{
			// Clone CS
			CS cs = oStreamCS;
			xHeight = cs.Height;
			// The index keeps pointing at the host CS with the same position in the document.
			xIndex = cs.Index;
			xPosition = cs.Position;
			xQSFilters = cs.QSFilters;
			xRelatedSMAPProperties = cs.RelatedSMAPProperties;
			xParentStream = cs.ParentStream;

			xParentDoc = oParentDoc;
			oParentDoc.CoordinateSystems.AddStreamCS(this);
		}


		internal CADCoordinateSystem(CSProxy oCSExchange, CADDocumentBase oParentDoc) : base(oCSExchange.FullName)
		{
			xParentDoc = oParentDoc;

			// Create it here with some default settings
			CSProxy cs = oCSExchange;
			xIndex = cs.Index;
			// Position is taken as the inherited object itself, so these writes change this CS; a
			// value-type Position would make them lost.
			Position pos = xPosition;
			pos.X = oCSExchange.X;
			pos.Y = oCSExchange.Y;
			pos.Z = oCSExchange.Z;
			pos.Rx = oCSExchange.RX;
			pos.Ry = oCSExchange.RY;
			pos.Rz = oCSExchange.RZ;

			oParentDoc.CoordinateSystems.AddStreamCS(this);
		}


		//------------------------------------------------------------------
		// ParentDoc
		//------------------------------------------------------------------
		public CADDocumentBase ParentDoc
		{
			get
			{
				return xParentDoc;
			}
			set
			{
				xParentDoc = value;
			}
		}

		//------------------------------------------------------------------
		// Visible
		//------------------------------------------------------------------
		public bool Visible
		{
			set
			{
				// Addresses the host CS by stored index, so it breaks if CSes are deleted or
				// reordered in the host.
				xParentDoc.CADSlave.SetGeomCSVisibility(xParentDoc.CADObject, xIndex, value);
			}
			get
			{
				return xParentDoc.CADSlave.GetGeomCSVisibility(xParentDoc.CADObject, xIndex);
			}
		}


		//------------------------------------------------------------------
		// CADObject
		//------------------------------------------------------------------
		public object CADObject
		{
			get
			{
				return xParentDoc.CADSlave.GetCoordinateSystemCOMObject(xParentDoc.CADObject, xIndex);
			}
		}

		//------------------------------------------------------------------
		// SetCoordinates
		//------------------------------------------------------------------
		public bool SetCoordinates(ref double X, ref double Y, ref double Z, ref double RX, ref double RY, ref double RZ)
		{
			try
			{
				// As the Stream is a passed to the plugin only at document opening time, after.
				// We must changed this data as well.
				Position pos = Position;
				pos.X = X;
				pos.Y = Y;
				pos.Z = Z;
				pos.Rx = RX;
				pos.Ry = RY;
				pos.Rz = RZ;
				xParentDoc.SaveCSStream(false);

				// Index 0 means the CS is found by name.
				xParentDoc.CADSlave.SetGeomCSCoordinates(xParentDoc.CADObject, FullName, 0, X, Y, Z, RX, RY, RZ);

				return true;
			}
			catch
			{
				return false;
			}
		}


		//------------------------------------------------------------------
		// GetCoordinates
		//------------------------------------------------------------------
		public bool GetCoordinates(ref double X, ref double Y, ref double Z, ref double RX, ref double RY, ref double RZ)
		{
			try
			{
				// Reads only the stream copy; a CS moved directly in the host is not reflected.
				Position pos = Position;
				X = pos.X;
				Y = pos.Y;
				Z = pos.Z;
				RX = pos.Rx;
				RY = pos.Ry;
				RZ = pos.Rz;
				return true;
			}
			catch
			{
				return false;
			}
		}

	}


	//===========================================================================
	// CADCoordinateSystems
	//===========================================================================
	public class CADCoordinateSystems
	{
		// Data fields
		protected CADDocumentBase xParent;


		//------------------------------------------------------------------
		// Constructor
		//------------------------------------------------------------------
		internal CADCoordinateSystems(CADDocumentBase oParent)
		{
			xParent = oParent;
		}

		//------------------------------------------------------------------
		// Parent
		//------------------------------------------------------------------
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
				// With a stream the count comes from the stream, otherwise from the host;
				// PhysicalCount always asks the host.
				if (xParent.CSStream != null)
					return xParent.CSStream.CSystems.Count;
				else
					return xParent.CADSlave.GetGeomCSCount(xParent.CADObject);
			}
		}

		public int PhysicalCount
		{
			get
			{
				return xParent.CADSlave.GetGeomCSCount(xParent.CADObject);
			}
		}

		// Usage restricted to Coordinate Systems stored in CADStream. Not to Csystem.iwprt defined in template files
		public CADCoordinateSystem this[string sName]
		{
			get
			{
				CADCoordinateSystem CS = null;
				int idx = 0;
				try
				{
					try
					{
						// Any failure, including a missing stream, falls back to a host lookup by
						// name; a host index of 0 or less means not found and gives null.
						CS = (CADCoordinateSystem)xParent.CSStream.CSystems[sName];
					}
					catch
					{
						idx = xParent.CADSlave.GetGeomCSIndexByName(xParent.CADObject, sName);
						if (idx > 0)
							CS = this[idx];
					}
					return CS;
				}
				catch
				{
					return null;
				}
			}
		}


		// Usage restricted to Coordinate Systems stored in CADStream. Not to Csystem.iwprt defined in template files
		public CADCoordinateSystem this[int Index]
		{
			get
			{
				CADCoordinateSystem CS = null;
				string sName = "";

				try
				{
					try
					{
						// Indexing the stream is tried first; on failure a wrapper is built from
						// the host name and registered in the stream.
						CS = (CADCoordinateSystem)xParent.CSStream.CSystems[Index];
					}
					catch
					{
						// If it's in CADStream the next sentence fails. And this where we create a new local CoordinateSystem
						sName = xParent.CADSlave.GetGeomCSNameByIndex(xParent.CADObject, Index);

						// An empty host name means no CS at that index, so null is returned.
						if (sName.Length > 0)
						{
							CS = new CADCoordinateSystem(sName, xParent);
							Position Pos = CS.Position;
							CS.FullName = sName;
							CS.Index = Index;
							CS.ParentDoc = xParent;
						}
					}
					return CS;
				}
				catch
				{
					return null;
				}
			}
		}

		//------------------------------------------------------------------
		// CreateNew
		// Description:
		// Parameters: sName, X, Y, Z, RX, RY, RZ
		// Returns: 	A CADCoordinateSystem object
		//------------------------------------------------------------------
		public CADCoordinateSystem CreateNew(string sName, double X, double Y, double Z, double RX, double RY, double RZ)
		{
			CADCoordinateSystem CS = null;
			int iIndex = 0;

			try
			{
				CS = null;

				// If the ummanage CS file doesn't exist we create it before create any CS.
				if (xParent.CSStream == null)
					xParent.CSStream = new CSStream("");

				// This create a CS with the specified name at the given location.
				iIndex = xParent.CADSlave.CreateGeomCS(xParent.CADObject, sName, X, Y, Z, RX, RY, RZ);

				// A positive index means the host made the CS; the indexer then builds or returns
				// the wrapper.
				if (iIndex > 0)
				{
					CS = (CADCoordinateSystem)xParent.CoordinateSystems[iIndex];
					if (CS != null)
					{
						Position pos = CS.Position;
						pos.X = X;
						pos.Y = Y;
						pos.Z = Z;
						pos.Rx = RX;
						pos.Ry = RY;
						pos.Rz = RZ;
						xParent.SaveCSStream(false);
					}
				}
			}
			catch (Exception ex)
			{
				return null;
			}

			return CS;
		}


		internal bool AddStreamCS(CADCoordinateSystem oCS)
		{
			try
			{
				// Keyed by full name; a duplicate name makes Add throw and this returns false.
				xParent.CSStream.CSystems.Add(oCS, oCS.FullName);
				return true;
			}
			catch
			{
				return false;
			}
		}


		//------------------------------------------------------------------
		// DeleteCS
		//------------------------------------------------------------------
		public void DeleteCS(int Index)
		{
			// This operation fails if the CS is in a collision state (overlapped with another CS)
			xParent.CADSlave.DeleteGeomCS(xParent.CADObject, "", Index);
			// If the backing failed the below code won't be executed and we have to take care of this
			try
			{
				// Stream removal errors, including a missing stream, are ignored once the host CS
				// is gone.
				xParent.CSStream.CSystems.Remove(Index);
				xParent.SaveCSStream(false);
			}
			catch
			{
			}
		}


		//------------------------------------------------------------------
		// DeleteCS
		//------------------------------------------------------------------
		public void DeleteCS(string sName)
		{
			// This operation fails if the CS is in a collision state (overlapped with another CS)
			xParent.CADSlave.DeleteGeomCS(xParent.CADObject, sName, 0);
			// If the backing failed the below code won't be executed and we have to take care of this
			try
			{
				xParent.CSStream.CSystems.Remove(sName);
				xParent.SaveCSStream(false);
			}
			catch
			{
			}
		}

	}
}
