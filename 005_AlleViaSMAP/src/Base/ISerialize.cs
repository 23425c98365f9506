using System.Xml;

namespace AlleVia.SMAP.Base
{
	/// <summary>
	/// An object of the CS stream that writes itself as an xml node and reads itself back from one.
	/// </summary>
	public interface ISerialize
	{
		XmlNode Serialize(XmlDocument xmlParentDoc);

		/// <summary>
		/// Returns the filled object, or null when the node is not of this kind.
		/// </summary>
		object Deserialize(XmlNode Node);
	}
}
