/*
 * Pairs a CAD coordinate system with a stream CS object. Both are plain settable fields that stay
 * null until they are assigned. The nested MyCollection is a typed list of these pairs.
 */
using System.Collections;
using AlleVia.SMAP.Base.Unicad;

namespace AlleVia.SMAP.Base
{
	public class CSPair
	{
		#region variables
			private CADCoordinateSystem xCS1;
			private AlleVia.SMAP.Base.Streams.CS xCS2;
		#endregion
		
		#region properties
			public CADCoordinateSystem CS1
			{
				set{ xCS1 = value; }
				get{ return xCS1; }
			}

			public AlleVia.SMAP.Base.Streams.CS CS2
			{
				set{ xCS2 = value; }
				get{ return xCS2; }
			}
		#endregion

		#region constructors
			public CSPair()
			{

			}
		#endregion


				/// <summary>
				/// Typed wrapper over CollectionBase. The indexer casts each stored item back to
				/// CSPair. Add returns the zero-based index of the new item, and an out-of-range
				/// index throws ArgumentOutOfRangeException.
				/// </summary>
				public class MyCollection : CollectionBase
		{
			public CSPair this[int index]
			{
				get{ return ((CSPair)List[index]); }
				set{ List[index] = value; }
			}

			public int Add( CSPair value )
			{
				return(List.Add( value ));
			}
		}
	}
} // namespace AlleVia.SMAP.Base
