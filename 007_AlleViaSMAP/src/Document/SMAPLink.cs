/*
 * Stores, finds and removes one master–slave link row in doc_links, identified by the two document
 * IDs and the link type captured at construction. Each operation goes through Exec, which binds
 * that key as parameters in the placeholder syntax of the configured database type.
 */
using System.Data;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.DB;
using AlleVia.SMAP.Base.DB.Executive;

namespace AlleVia.SMAP.Document
{
    /// <summary>A link of one catalogue document (master) to another (slave), as doc_links stores it.</summary>
    public class SMAPLink
    {
        /// <summary>
        /// Master ID, slave ID and link type as int, in the order of the {0}, {1}, {2}
        /// placeholders.
        /// </summary>
        private readonly object[] m_Key;

        public SMAPLink(Document master, Document slave, LinkType type)
        {
            m_Key = new object[] { master.ID, slave.ID, (int)type };
        }

        /// <summary>True when both documents are stored, they differ, and the link is not stored yet.</summary>
        public bool TestDBInsert()
        {
            // The && chain keeps the count query from running for unsaved or identical documents.
            // Convert.ToInt32 absorbs whatever numeric type the provider returns for count(*).
            return (int)m_Key[0] > 0 && (int)m_Key[1] > 0 && (int)m_Key[0] != (int)m_Key[1]
                && System.Convert.ToInt32(Exec("select count(*) from doc_links where id_master = {0} and id_slave = {1} and linktype = {2}", true)) == 0;
        }

        public void Save()
        {
            Exec("insert into doc_links (id_master, id_slave, linktype) values ({0}, {1}, {2})", false);
        }

        public void Delete()
        {
            Exec("delete from doc_links where id_master = {0} and id_slave = {1} and linktype = {2}", false);
        }

        private object Exec(string sql, bool scalar)
        {
            using (IDbCommand cmd = Administrative.Get_Connection().CreateCommand())
            {
                for (int i = 0; i < m_Key.Length; i++)
                {
                    IDbDataParameter p = cmd.CreateParameter();
                    p.ParameterName = (Administrative.DBInfo.Typ == DBType.Oracle ? "p" : "@p") + i;
                    p.Value = m_Key[i];
                    cmd.Parameters.Add(p);
                    // Access takes positional ? markers, so the parameters must be added in
                    // placeholder order, which this loop does. Oracle gets :p0 and the others @p0.
                    sql = sql.Replace("{" + i + "}", Administrative.DBInfo.Typ == DBType.ACCESS ? "?" : (Administrative.DBInfo.Typ == DBType.Oracle ? ":" : "@") + "p" + i);
                }
                cmd.CommandText = sql;
                // Only the command is disposed here, not the connection.
                return scalar ? cmd.ExecuteScalar() : cmd.ExecuteNonQuery();
            }
        }
    }
}
