/*
 * Holds the origin and the three rotation angles of a coordinate system, and round-trips them
 * through a POSITION element with one child element per value. Each number is written with
 * GeneralBase.DblToStr and read back with GeneralBase.StrToDbl.
 */
using System.Xml;

using AlleVia.SMAP.Base;

namespace AlleVia.SMAP.Base.Streams
{
	/// <summary>
	/// This class represents the position of a CS: origin and rotation angles.
	/// </summary>
	public class Position: ISerialize
	{
		internal const string XML_POSITION = "POSITION";

		/// <summary>
		/// These names are in the same order as the values array in Serialize: index i pairs a name
		/// with a value, so the two must stay aligned.
		/// </summary>
		private static readonly string[] XML_VALUES = { "X", "Y", "Z", "RX", "RY", "RZ" };

		public double X;
		public double Y;
		public double Z;
		public double Rx;
		public double Ry;
		public double Rz;

		/// <summary>
		/// Serializes this position.
		/// </summary>
		public XmlNode Serialize( XmlDocument xmlParentDoc)
		{
			XmlNode xmlRoot = xmlParentDoc.CreateNode( XmlNodeType.Element, XML_POSITION, "");
			double[] values = { X, Y, Z, Rx, Ry, Rz };
			for ( int i = 0; i < XML_VALUES.Length; i++)
			{
				XmlNode xmlNode = xmlParentDoc.CreateNode( XmlNodeType.Element, XML_VALUES[i], "");
				xmlNode.InnerText = GeneralBase.DblToStr( values[i]);
				xmlRoot.AppendChild( xmlNode);
			}
			return xmlRoot;
		}

		/// <summary>
		/// Deserializes the passed position node; unknown children are ignored.
		/// </summary>
		public object Deserialize( XmlNode Node)
		{
			// A node of another kind gives null and leaves this position untouched.
			if ( Node.Name != XML_POSITION)
				return null;
			// The children may come in any order. A missing child keeps the field's current value,
			// and when a child repeats, the last one wins.
			foreach ( XmlNode xmlChildNode in Node.ChildNodes)
			{
				string text = xmlChildNode.InnerText;
				switch ( xmlChildNode.Name)
				{
					case "X": X = GeneralBase.StrToDbl( text); break;
					case "Y": Y = GeneralBase.StrToDbl( text); break;
					case "Z": Z = GeneralBase.StrToDbl( text); break;
					case "RX": Rx = GeneralBase.StrToDbl( text); break;
					case "RY": Ry = GeneralBase.StrToDbl( text); break;
					case "RZ": Rz = GeneralBase.StrToDbl( text); break;
				}
			}
			// The same object is filled in place and returned, not a new one.
			return this;
		}
	}
}
