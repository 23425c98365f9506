using System;

namespace AlleVia.SMAP.ISMAP3D
{
	public enum PlotOption
	{
		PlotCurrentSheet,
		PlotAllSheets,
		PlotSelectedSheets
	}

	/// <summary>
	/// A plug-in that plots the active draft instead of the CAD program.
	/// </summary>
	public interface I_PlotDraft
	{
		string PrinterName { get; set; }
		int Copies { get; set; }
		int Scale { get; set; }
		int SheetIndex { get; set; }
		void Plot(PlotOption Option);
	}

	public static class InterfaceFinder
	{
		/// <summary>
		/// Creates the first public class of the loaded assemblies that implements the interface
		/// and has a constructor without parameters; null when there is none.
		/// </summary>
		public static object GetFirstInterface(Type tInterface)
		{
			foreach (System.Reflection.Assembly asm in AppDomain.CurrentDomain.GetAssemblies())
			{
				Type[] types;
				try
				{
					types = asm.GetExportedTypes();
				}
				catch (Exception)
				{
					continue;
				}
				foreach (Type t in types)
				{
					if (t.IsClass && !t.IsAbstract && tInterface.IsAssignableFrom(t) && t.GetConstructor(Type.EmptyTypes) != null)
						return Activator.CreateInstance(t);
				}
			}
			return null;
		}
	}
}
