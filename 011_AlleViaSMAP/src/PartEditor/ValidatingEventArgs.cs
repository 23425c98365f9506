/*
 * Carries a part type and an arbitrary data object to Validating handlers. Both are fixed at
 * construction, and handlers can set the public Cancel field.
 */
namespace AlleVia.SMAP.PartEditor
{
    public class ValidatingEventArgs
    {
        public bool Cancel;
        readonly PART_TYPE m_pt;
        private readonly object m_dat;

        public PART_TYPE Source
        {
            get
            {
                return m_pt;
            }
        }

        public object Data
        {
            get
            {
                return m_dat;
            }
        }

        public ValidatingEventArgs(PART_TYPE pt, object data)
        {
            m_pt = pt;
            m_dat = data;
        }
    }
}
