using System;
using System.ComponentModel;

using AlleVia.SMAP.Base;

using AlleVia.SMAP.Document;

namespace AlleVia.SMAP.PartRecognizer
{
    /// <summary>
    /// Adds a per-document ratio table, keyed by integer ID, to MultiDocArray.
    /// </summary>
    public class PR_ResultArray: MultiDocArray, I_PRDocArray
	{
		#region CD_RATIO_Property

		protected System.Collections.Hashtable mPR_Ratio = new System.Collections.Hashtable();

		#endregion


		#region Getting Result
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public double GetRatio ( int id )
		{
			if ( mPR_Ratio.Contains ( id ) == true )
			{
				// Unboxing is safe because SetRatio stores only doubles.
				return (double)(mPR_Ratio[id]);
			}
			else
			{
				return 0;
			}
		}
		
		public void SetRatio(int id, double value)
		{
			// Overwrites any ratio already stored for the ID.
			mPR_Ratio[id] = value;
		}
		#endregion
				
	}
}
