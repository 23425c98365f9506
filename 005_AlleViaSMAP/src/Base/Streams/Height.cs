/*
 * Holds a height setting made of a method string plus minimum, maximum and fixed values, and
 * converts it to and from a HEIGHT XML element. Serialize writes the method first and then the
 * three numbers through GeneralBase.DblToStr. Deserialize reads the children back in whatever
 * order they appear, parsing numbers with GeneralBase.StrToDbl, and fills this same instance. It
 * ignores children with unknown names and returns null when the element itself is not HEIGHT.
 */
using System.Xml;

using AlleVia.SMAP.Base;

namespace AlleVia.SMAP.Base.Streams
{
	/// <summary>
	/// This class represents a height object.
	/// </summary>
	public class Height: ISerialize
	{
		#region " Declarations "

		private double xMinHeight;
		private double xMaxHeight;
		private double xFixedHeight;

		/// <summary>
		/// Serialize uses this name for the element it writes, and Deserialize requires it. CS
		/// dispatches on its own "HEIGHT" constant, so the two values must stay equal or stored
		/// heights are skipped on load.
		/// </summary>
		internal const string XML_HEIGHT = "HEIGHT";

        protected const string XML_HEIGHTMETHOD = "HEIGHTMETHOD";
        protected const string XML_MINHEIGHT = "MINHEIGHT";
        protected const string XML_MAXHEIGHT = "MAXHEIGHT";
        protected const string XML_FIXEDHEIGHT = "FIXEDHEIGHT";
        #endregion

        #region " Internal vars "

        private string xHeightMethod = "";

		#endregion

		#region " Constructors and Destructors "

        /// <summary>
        /// Leaves the method empty and all three heights at 0.0. CS creates a Height this way and
        /// later fills it through Deserialize.
        /// </summary>
        public Height()
        {
        }
        /// <summary>
		/// Standard Constructor
		/// </summary>
		public Height( string HeightMethod, double MinHeight, double MaxHeight)
		{
			// FixedHeight is not set here and stays 0.0.
			xHeightMethod = HeightMethod;
			xMinHeight = MinHeight;
			xMaxHeight = MaxHeight;
		}

		/// <summary>
		/// Standard Constructor
		/// </summary>
		public Height( string HeightMethod, double MinHeight, double MaxHeight, double FixedHeight)
		{
			xHeightMethod = HeightMethod;
			xMinHeight = MinHeight;
			xMaxHeight = MaxHeight;
			xFixedHeight = FixedHeight;
		}
		#endregion

		#region " Public property implementations "

		public string HeightMethod
		{
			get
			{
				return this.xHeightMethod;
			}
			set
			{
				this.xHeightMethod = value;
			}
		}

		public double MinHeight
		{
			get
			{
				return this.xMinHeight;
			}
			set
			{
				this.xMinHeight = value;
			}
		}

		public double MaxHeight
		{
			get
			{
				return this.xMaxHeight;
			}
			set
			{
				this.xMaxHeight = value;
			}
		}

		public double FixedHeight
		{
			get
			{
				return this.xFixedHeight;
			}
			set
			{
				this.xFixedHeight = value;
			}
		}
		#endregion

		#region " Serialization & Deserialization "

		/// <summary>
		/// Serializes this height.
		/// </summary>
		/// <param name="xmlParentDoc">Xml parent document.</param>
		/// <returns>Class representation of xml node.</returns>
		public XmlNode Serialize( XmlDocument xmlParentDoc)
		{
			XmlNode xmlRoot = null;
			XmlNode xmlNode = null;

			//create root node
			xmlRoot = xmlParentDoc.CreateNode( System.Xml.XmlNodeType.Element, XML_HEIGHT,"");

			//create node "HEIGHTMETHOD"
			xmlNode = xmlParentDoc.CreateNode( System.Xml.XmlNodeType.Element, XML_HEIGHTMETHOD,"");
			xmlNode.InnerText = HeightMethod;
			xmlRoot.AppendChild( xmlNode);

			//create node "FIXEDHEIGHT"
			xmlNode = xmlParentDoc.CreateNode( System.Xml.XmlNodeType.Element, XML_FIXEDHEIGHT,"");
			// Numbers are written with DblToStr and read back with StrToDbl in Deserialize, so a
			// change to one of these conversions should be matched in the other.
			xmlNode.InnerText = GeneralBase.DblToStr( FixedHeight);
			xmlRoot.AppendChild( xmlNode);

			//create node "MAXHEIGHT"
			xmlNode = xmlParentDoc.CreateNode( System.Xml.XmlNodeType.Element, XML_MAXHEIGHT,"");
			xmlNode.InnerText = GeneralBase.DblToStr( (double) MaxHeight);
			xmlRoot.AppendChild( xmlNode);

			//create node "MINHEIGHT"
			xmlNode = xmlParentDoc.CreateNode( System.Xml.XmlNodeType.Element, XML_MINHEIGHT,"");
			xmlNode.InnerText = GeneralBase.DblToStr( (double) MinHeight);
			xmlRoot.AppendChild( xmlNode);

			return xmlRoot;
		}

		/// <summary>
		/// Deserializes the passed height node.
		/// </summary>
		/// <param name="Node">Node to deserialize.</param>
		/// <returns>This height.</returns>
		public object Deserialize(XmlNode Node )
		{
			XmlNode xmlChildNode = null;
			int i = 0;

			//Is this node valid?
			if ( Node.Name == XML_HEIGHT)
			{
				// scan through height childs
				for ( i=0; i<=Node.ChildNodes.Count-1; i++ )
				{
					// save child in local
					xmlChildNode = Node.ChildNodes[ i ];

					switch ( xmlChildNode.Name )
					{
						case XML_HEIGHTMETHOD:
							xHeightMethod = xmlChildNode.InnerText;
							break;

						case XML_MAXHEIGHT:
							xMaxHeight = GeneralBase.StrToDbl( xmlChildNode.InnerText);
							break;

						case XML_MINHEIGHT:
							xMinHeight = GeneralBase.StrToDbl( xmlChildNode.InnerText);
							break;

						case XML_FIXEDHEIGHT:
							xFixedHeight = GeneralBase.StrToDbl( xmlChildNode.InnerText);
							break;

					}
				}
				// Returns this same instance, which is why CS can call Deserialize and ignore the
				// result.
				return this;
			} 
			else
			{
				return null;
			}
		}

		#endregion
	}
}
