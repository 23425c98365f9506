/*
 * Reads a Solid Edge document through late-bound dynamic calls: one method queries its variables
 * with the pattern "*", and the other returns its read-only flag, or true if reading it throws.
 */
using System;

using System.Windows.Forms;

using SolidEdge.Framework.Interop;
namespace AlleVia.SMAP.Base.Unicad
{
    public partial class SEObjectFunctions
    {
        public static global::SolidEdge.Framework.Interop.VariableList GetVariableQuery(dynamic oDoc)
        {
            return oDoc.Variables.Query("*");
        }

        public static bool GetDocumentReadOnlyState(dynamic oDoc)
        {
            try
            {
                return oDoc.ReadOnly;
            }
            catch (Exception)
            {
                return true;
            }
        }
    }
}
