using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;

namespace AlleVia.SMAP
{
    partial class Catalogue
    {
        partial void Setup() => BaseSettings.CADType = (int)CAD_TYPE.UCCT_SOLIDEDGE;
    }
}
