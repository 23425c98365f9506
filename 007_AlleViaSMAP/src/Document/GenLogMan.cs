/*
 * Redirects log messages to a progress form: each message overwrites the form's tooltip text, and
 * the style, filter and long text are ignored.
 */
using Microsoft.VisualBasic;
using static AlleVia.SMAP.Base.LogMan;

namespace AlleVia.SMAP.Document
{
    public class GenLogMan : AlleVia.SMAP.Base.LogMan
    {
        protected GenProgressForm m_fgen;

        public GenLogMan(GenProgressForm fgen)
        {
            m_fgen = fgen;
        }

        public override MsgBoxResult Log(string txt, MsgBoxStyle ls = MsgBoxStyle.OkOnly, LOG_MODE lmFilter = LOG_MODE.ALL, string txtLong = null)
        {
            m_fgen.strToolTip = txt;
            // Callers get zero, not a button result.
            return 0;
        }

    }

}
