/*
 * Keeps a static set of controls and calls Apply2007Style on each one when NotifyStyleChanged
 * runs. Register and Unregister ignore null, and the set stores equal controls only once.
 */
namespace AlleVia.Common.UserInterfaces.DotNetBar
{
    using System.Collections.Generic;

    public static class OfficeStyleManager
    {
        private static readonly HashSet<IOfficeStyleControl> controls = new HashSet<IOfficeStyleControl>();

        public static void NotifyStyleChanged()
        {
            // Apply2007Style must not register or unregister controls, because changing the set
            // during this loop makes the enumeration throw.
            foreach (IOfficeStyleControl control in controls)
            {
                control.Apply2007Style();
            }
        }

        public static void Register(IOfficeStyleControl control)
        {
            if (control != null)
            {
                controls.Add(control);
            }
        }

        public static void Unregister(IOfficeStyleControl control)
        {
            if (control != null)
            {
                controls.Remove(control);
            }
        }
    }
}
