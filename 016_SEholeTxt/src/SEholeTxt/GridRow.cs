using System.Collections;

namespace SEholeTxt
{
    /// <summary>One row of a &lt;STD&gt;_DATA_THRD table, with the family and the inch/metric flags worked out from it.</summary>
    class GridRow
    {
        public string m_size;
        public double m_nominal_dia;
        public double m_advance;
        public double m_internal_minori_diam;
        public double m_external_minor_diameter;
        public double m_tapDrill;
        public double m_tpu;
        public short m_key;
        public string m_thd_desc;
        public string m_threadtypes;
        public string m_thread_family;
        public bool m_enabled;
        public string m_family;
        public int m_metric_flag;
        public int m_inch_flag;
    }

    /// <summary>One straight or tapered pipe thread row of the thread and pipe-drill tables.</summary>
    class taperedPipe
    {
        public int m_metric_flag;
        public int m_inch_flag;
        public int m_straight_pipe;
        public int m_tapered_pipe;
        public double m_nominal_dia;
        public double m_internal_minori_diam;
        public double m_external_minor_diameter;
        public double m_out_pipe_dia;
        public double m_ext_thd;
        public double m_inside_dia;
        public double m_int_thrds;
        public double m_thd_hgt;
        public string m_thrd_external;
        public string m_thrd_internal;
        public string m_thrd_family;
        public string m_thread_types;
    }

    class currentTableInfo
    {
        public int m_total_rows;
        public int m_total_columns;
    }

    /// <summary>Orders hole rows by nominal diameter, then family, so that repeats are adjacent.</summary>
    class comparerClass : IComparer
    {
        public int Compare(object x, object y)
        {
            GridRow a = (GridRow)x, b = (GridRow)y;
            int c = a.m_nominal_dia.CompareTo(b.m_nominal_dia);
            return c != 0 ? c : string.CompareOrdinal(a.m_family, b.m_family);
        }
    }

    /// <summary>Orders pipe rows by nominal diameter, then thread family, so that repeats are adjacent.</summary>
    class myPipeClass : IComparer
    {
        public int Compare(object x, object y)
        {
            taperedPipe a = (taperedPipe)x, b = (taperedPipe)y;
            int c = a.m_nominal_dia.CompareTo(b.m_nominal_dia);
            return c != 0 ? c : string.CompareOrdinal(a.m_thrd_family, b.m_thrd_family);
        }
    }
}
