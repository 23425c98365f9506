namespace AlleVia.SMAP.Base.Unicad
{
	/// <summary>
	/// A coordinate system as exchanged with the host: name, host index and location.
	/// </summary>
	public class CSProxy
	{
		public string FullName = "";
		public int Index;
		public double X;
		public double Y;
		public double Z;
		public double RX;
		public double RY;
		public double RZ;
	}
}
