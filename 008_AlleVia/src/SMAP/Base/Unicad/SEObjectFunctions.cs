/*
 * Recursively gathers the file names of every sub-occurrence below an assembly occurrence into a
 * Visual Basic Collection, using each name as both item and key. Names already present are
 * skipped, so a subassembly met twice is expanded only once.
 */
using Microsoft.VisualBasic;
using System;

namespace AlleVia.SMAP.Base.Unicad
{
    public partial class SEObjectFunctions
    {
        /// <summary>
        /// Create a list of all sub occurence in an assembly
        /// </summary>
        public static void MakeListOfAllSubOcc(dynamic occur, ref Collection c)
        {
            dynamic subocc;

            try
            {
                // Treats the argument as a single occurrence and walks its SubOccurrences.
                foreach (dynamic tempLoopVar_subocc in occur.SubOccurrences)
                {
                    subocc = tempLoopVar_subocc;
                    if (!c.Contains(subocc.SubOccurrenceFileName))
                    {
                        c.Add(subocc.SubOccurrenceFileName, subocc.SubOccurrenceFileName);
                        // The recursive call passes a SubOccurrences collection rather than one
                        // occurrence.
                        if (subocc.Subassembly)
                            MakeListOfAllSubOcc(subocc.SubOccurrences, ref c);
                    }
                }
            }
            catch (Exception)
            {
                // If reading SubOccurrences on the argument throws, the argument itself is
                // enumerated as a collection of sub-occurrences.
                foreach (dynamic tempLoopVar_subocc in occur)
                {
                    subocc = tempLoopVar_subocc;
                    if (!c.Contains(subocc.SubOccurrenceFileName))
                    {
                        c.Add(subocc.SubOccurrenceFileName, subocc.SubOccurrenceFileName);
                        if (subocc.Subassembly)
                            MakeListOfAllSubOcc(subocc.SubOccurrences, ref c);
                    }
                }
            }
        }
    }
}
