using AlleVia.Common.Streams;

namespace AlleVia.SMAP.Base
{
    /// <summary>
    /// A condition on the value of the property whose GUID is given; the property's id and class
    /// are read from the database (id -1 when it has no such property).
    /// </summary>
    public class FilterClauseGUID : FilterClause
    {
        public FilterClauseGUID(string propGUID, Comparation comparator, string value)
            : base(-1, PROP_CLASS.PROP_DESCR, comparator, value)
        {
            DB.DBProp.GetIDSMtypByGUID(propGUID, ref Prop, ref Smap_type);
        }
    }
}
