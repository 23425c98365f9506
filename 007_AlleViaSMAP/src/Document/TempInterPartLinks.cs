namespace AlleVia.SMAP.Document
{
    /// <summary>
    /// Immutable pair of two integers fixed at construction; neither value can change afterwards.
    /// </summary>
    class TempInterPartLinks
    {
        private readonly int m_i;
        private readonly int m_j;

        public TempInterPartLinks(int i, int j)
        {
            this.m_i = i;
            this.m_j = j;
        }

        public int I
        {
            get { return m_i; }
        }

        public int J
        {
            get { return m_j; }
        }

    }
}
