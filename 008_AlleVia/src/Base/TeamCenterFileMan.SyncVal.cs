using System;
using Microsoft.VisualBasic;

namespace AlleVia.Base
{
    public partial class TeamCenterFileMan : ManagedFileMan
    {
        void SyncVal(ref string uidVal, ref string mfkVal)
        {
             // Strings.Len returns 0 for null, so null counts as empty; if both are empty, uidVal
             // just takes mfkVal's empty value.
             if ( Strings.Len(uidVal) == 0 ) {
                //-- set the uidVal to this value
                uidVal = mfkVal;
                return;
            }

            if ( Strings.Len(mfkVal) == 0 ) {
                //-- set the local val to set the case
                mfkVal = uidVal;
                return;
            }

            // Equals is ordinal and case-sensitive, so values differing only in letter case still
            // overwrite mfkVal.
            if ( uidVal.Equals(mfkVal) == false ) {
                //-- vals dont equal set the local val with the uid to get the case right
                mfkVal = uidVal;
            }
        }
    }
}
