using System;
using System.Data;
using System.Globalization;
using AlleVia.Common;
using AlleVia.Common.Streams;
using AlleVia.Common.Streams.Datasets;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Cad;

namespace AlleVia.SMAP.Document
{
    /// <summary>
    /// What the parts streams do with the document model: the file properties a generation stream
    /// keeps per variant (class STANDARD by FILE_ID, CAD by its offset from CADPropsStartID, CUSTOM by
    /// name) and the CAD variables of a variant.
    /// </summary>
    public static class Extensions
    {
        /// <summary>
        /// Sets the CAD variables of the variant (the characteristics with a variable, then the
        /// stream's own variables) and its thread values, and adds the variant's file properties to
        /// pm. Without a CAD only the properties are taken.
        /// </summary>
        public static void Process(this GenStream gs, GenStreamSet gds, int idVariant, CADClient cm, SMAPInfo si, PropMan pm)
        {
            if (cm != null)
            {
                if (si != null && si.ss != null)
                    foreach (PropItem p in si.pm.PropItemArray(si.ss.iPart))
                        if (!p.bIsConst)
                            cm.g_VariableEdit(p.strVariable, p.strDisplayValue(), p.strUnit, p.nUnitClass);
                foreach (GenStreamSet.VarsRow r in gds.Vars.Select("idVariant = " + idVariant))
                {
                    UNIT_CLASS uc = UNIT_CLASS.uccNone;
                    UNIT unit = UNIT.NONE;
                    if (r.strUnit.Length > 0)
                        UnitMan.UnitFromString(r.strUnit, ref uc, ref unit);
                    cm.g_VariableEdit(r.strVariable, r.nValue.ToString(CultureInfo.InvariantCulture), r.strUnit, uc);
                }
                foreach (GenStreamSet.ThreadsRow r in gds.Threads.Select("idVariant = " + idVariant))
                    cm.g_SetThreadDesc(r.strFeature, r.strValue);
            }
            AddProps(gds, pm, idVariant);
        }

        /// <summary>Adds the file properties the stream keeps for the variant to pm.</summary>
        public static void AddPropsTo(this GenStream gs, PropMan pm, int idVariant)
        {
            AddProps(gs.gds, pm, idVariant);
        }

        /// <summary>Replaces the file properties the stream keeps for the variant by the standard, CAD and custom values of pm.</summary>
        public static void SetPropsFrom(this GenStream gs, PropMan pm, int idVariant)
        {
            foreach (DataRow r in gs.gds.Props.Select("idVariant = " + idVariant))
                r.Delete();
            gs.gds.Props.AcceptChanges();
            int i = 0;
            foreach (PropValTwin p in pm)
            {
                switch (p.SmapTyp)
                {
                    case PROP_CLASS.STANDARD:
                        gs.gds.Props.AddPropsRow(i++, idVariant, (short)p.SmapTyp, p.Id_prop, "", p.strVal);
                        break;
                    case PROP_CLASS.CAD:
                        gs.gds.Props.AddPropsRow(i++, idVariant, (short)p.SmapTyp, p.Id_prop - General.CADPropsStartID, "", p.strVal);
                        break;
                    case PROP_CLASS.CUSTOM:
                        gs.gds.Props.AddPropsRow(i++, idVariant, (short)p.SmapTyp, 0, p.Name, p.strVal);
                        break;
                }
            }
        }

        public static Language nAnyLang(SMAPInfo si)
        {
            return si.AnyLang;
        }

        public static string strAnyPartName(SingleStream ss)
        {
            return ss.strAnyPartName();
        }

        private static void AddProps(GenStreamSet gds, PropMan pm, int idVariant)
        {
            foreach (DataRow r in gds.Props.Select("idVariant = " + idVariant))
            {
                int idProp = Convert.ToInt32(r["idProp"]);
                string val = Convert.ToString(r["strValue"]);
                switch ((PROP_CLASS)Convert.ToInt32(r["nPropClass"]))
                {
                    case PROP_CLASS.STANDARD:
                        pm.NewStd((FILE_ID)idProp, val);
                        break;
                    case PROP_CLASS.CAD:
                        pm.NewCad(General.GetCADID(idProp + General.CADPropsStartID), val);
                        break;
                    case PROP_CLASS.CUSTOM:
                        pm.NewCustom(Convert.ToString(r["strName"]), val);
                        break;
                }
            }
        }
    }
}
