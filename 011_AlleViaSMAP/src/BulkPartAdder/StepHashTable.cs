/*
 * Keeps one wizard step per type, keyed by the type's hash code, and hands each added step the
 * shared edit report; looking up a type that is not yet stored creates and stores that step.
 */
using System;
using System.Collections;
using AlleVia.Common;

namespace AlleVia.SMAP.BulkPartAdder
{
	public class StepHashTable : Hashtable
	{
		private readonly SingleLangEditReport er;

		public StepHashTable(SingleLangEditReport er)
		{
			this.er = er;
		}

		public void Add(WizardStep ws)
		{
			Add(ws.GetType().GetHashCode(), ws);
			ws.Report = er;
		}

		public WizardStep this[Type typ]
		{
			get
			{
				if (Contains(typ.GetHashCode()))
				{
					return (WizardStep)((Hashtable)this)[typ.GetHashCode()];
				}

				// Not found so assume it should be created now
				var typNew = (WizardStep)typ.Assembly.CreateInstance(typ.FullName);
				Add(typNew);
				return typNew;
			}
			set
			{
				Add(value);
			}
		}
	}
}
