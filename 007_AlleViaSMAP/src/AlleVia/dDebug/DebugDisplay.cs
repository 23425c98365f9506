/*
 * Tallies, per ClassType value, how many objects were counted as created and as disposed, and
 * writes the counts into the grid of a shared ddDebugForm. The form is shown on the first call to
 * any counter method.
 */
using System;
using System.Windows.Forms;

namespace AlleVia.dDebug
{
    public class DebugDisplay
    {
        private static bool bInit = false;
        private static ddDebugForm F = new ddDebugForm();

        public static void InitForm()
        {
            F.Show();
            bInit = true;
        }

        public static void dd_NEW(ClassType typ)
        {
            if (!bInit) 
            {
                InitForm();
            }
            // Row is the enum value plus one because row 0 is the grid's header. Column 1 holds
            // Count and column 2 holds Disposed, so a value of 0 lands in row 1.
            F.flex[(int)(typ) + 1, 1] = Convert.ToInt32(F.flex[(int)(typ) + 1, 1]) + 1;
            F.Refresh();
        }

        public static void dd_Dispose(ClassType typ)
        {
            if (!bInit)
            {
                InitForm();
            }
            F.flex[(int)(typ) + 1, 2] = Convert.ToInt32(F.flex[(int)(typ) + 1, 2]) + 1;
            F.Refresh();
        }

        public static void dd_Finalize(ClassType typ)
        {
            if (!bInit)
            {
                InitForm();
            }
            // Finalize lowers both the Count and the Disposed columns by one.
            F.flex[(int)(typ) + 1, 1] = Convert.ToInt32(F.flex[(int)(typ) + 1, 1]) - 1;
            F.flex[(int)(typ) + 1, 2] = Convert.ToInt32(F.flex[(int)(typ) + 1, 2]) - 1;
            F.Refresh();
        }
    }
}
