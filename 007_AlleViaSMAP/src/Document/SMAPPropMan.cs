/*
 * Property manager for SMAP values: it names the property classes it accepts and reads or writes
 * SMAPValueDef entries keyed by property ID, with one lazily created UnitMan shared by all
 * instances.
 */
using AlleVia.Common.Streams;
using AlleVia.Base;
using AlleVia.SMAP.Base;

namespace AlleVia.SMAP.Document
{
	public class SMAPPropMan : PropMan
	{
		protected static UnitMan m_um = null;

		public static UnitMan um
		{
			get
			{
				if (m_um is null)
				{
					m_um = new UnitMan();
				}

				return m_um;
			}
		}

		public SMAPValueDef GetSMAP(SMAPPropDef prop)
		{
			// The stored entry itself is returned after its unit fields are overwritten from prop,
			// so that change stays in the store.
			var v = (SMAPValueDef)vd[prop.ID];
			v.UnitClass = prop.UnitClass;
			v.Unit = prop.Unit;
			v.CustomUnit = prop.CustomUnit;

			return v;
		}

		public void SetSMAP(SMAPPropDef prop, SMAPValueDef value)
		{
			var v = vd[prop.ID];
			// Only numeric slot 0, the text and the format are copied; slot 1 and the unit fields
			// of the target are left as they were.
			v.SetNumVal(0, value.NumVal);
			v.StrVal = value.StrVal;
			v.ValFormat = value.ValFormat;
		}

		public override bool IsClassSupported(PROP_CLASS pc)
		{
			switch (pc)
			{
				case PROP_CLASS.PC_INTEGER:
				case PROP_CLASS.PC_DOUBLE:
				case PROP_CLASS.PROP_PARM:
				case PROP_CLASS.PC_SMAP_GENERAL:
				case PROP_CLASS.PC_SMAP_TIMESTAMP:
				case PROP_CLASS.PC_MANAG_SMAP:
				case PROP_CLASS.PC_TAG:
					return true;
				default:
					return false;
			}
		}
	}
}
