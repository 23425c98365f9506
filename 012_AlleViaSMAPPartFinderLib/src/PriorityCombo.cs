using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.DB;

namespace AlleVia.SMAP.PartFinderLib
{
	/// <summary>
	/// Chooses the highest priority whose parts are listed: the priorities of the database in the
	/// user's language, after an entry for all parts (DefaultValue).
	/// </summary>
	[ComVisible(false)]
	public class PriorityCombo : AlleVia.Common.UserInterfaces.Controls.ComboC
	{
		public const int DefaultValue = int.MaxValue;

		public event EventHandler PriorityChanged;

		private readonly List<int> ids = new List<int>();

		public int Priority => SelectedIndex > 0 ? ids[SelectedIndex - 1] : DefaultValue;

		protected override void OnCreateControl()
		{
			base.OnCreateControl();
			Items.Clear();
			ids.Clear();
			Items.Add(LocalLRS.GetStr("strAll", "All"));
			try
			{
				foreach (dsPrior.PriorityRow row in Administrative.ReadPriority().Priority.Select("ID_Lang = " + (int)LocalLRS.Lang, "ID"))
				{
					ids.Add(row.ID);
					Items.Add(row.Priority);
				}
			}
			catch (Exception)
			{
			}
			SelectedIndex = 0;
		}

		protected override void OnSelectedIndexChanged(EventArgs e)
		{
			base.OnSelectedIndexChanged(e);
			PriorityChanged?.Invoke(this, e);
		}
	}
}
