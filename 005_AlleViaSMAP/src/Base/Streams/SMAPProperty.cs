#region " Imports "

using System;
using System.Xml;

using AlleVia.SMAP.Base;

#endregion

namespace AlleVia.SMAP.Base.Streams
{
	/// <summary>
	/// This class represents a SMAP-Property of a QuickStart filter or mirror object.
	/// </summary>
	/// <remarks>
	///     The internal storage of an SMAP-Property is:
	///     <list type="bullet">
	///     <item><description>Name</description></item>
	///     <item><description>Comparing sign (ie "=",">","&lt;",">=",..)</description></item>
	///     <item><description>Value</description></item>
	///     </list>
	/// </remarks>
	public class SMAPProperty: ISerialize
	{
		#region " Declarations "

		/// <summary>
		/// Comparation is written by its name with ToString and read back with Enum.Parse, so
		/// renaming a member breaks stored files.
		/// </summary>
		private Comparation xComparation;

		public const string XML_SMAPPROP = "SMAPPROP";
		private const string XML_NAME = "NAME";
		private const string XML_SIGN = "SIGN";
		private const string XML_VALUE = "VALUE";
		private const string XML_GUID = "GUID";
		#endregion

		#region " Internal vars "

		/// <summary>
		/// The GUID is optional: the three-argument constructor leaves it empty, and it is still
		/// written as an empty GUID element.
		/// </summary>
		private string xGUID = "";
		private string xName = "";
		private string xValue = "";

		#endregion

		#region " Constructors and Destructors "

		/// <summary>
		/// Intializes a new instance of the <see cref="SMAPProperty"/> class.
		/// </summary>
		/// <remarks>Standard constructor.</remarks>
		public SMAPProperty()
		{}

		/// <summary>
		/// Intializes a new instance of the <see cref="SMAPProperty"/> class.
		/// </summary>
		/// <param name="Name">Name.</param>
		/// <param name="Sign">Comparing sign.</param>
		/// <param name="Value">Value.</param>
		/// <remarks>Constructor with extra vars.</remarks>
		public SMAPProperty( string Name , Comparation Sign, string Value)
		{
			//init properties
			xName = Name;
			xValue = Value;
			xComparation = Sign;
		}
		
		/// <summary>
		/// Intializes a new instance of the <see cref="SMAPProperty"/> class.
		/// </summary>
		/// <param name="GUID">Property guid.</param>
		/// <param name="Name">Name.</param>
		/// <param name="Sign">Comparing sign.</param>
		/// <param name="Value">Value.</param>
		/// <remarks>Constructor with extra vars.</remarks>
		public SMAPProperty( string GUID, string Name , Comparation Sign, string Value)
		{
			//init properties
			xName = Name;
			xGUID = GUID;
			xValue = Value;
			xComparation = Sign;
		}

		#endregion

		#region " Properties "

		/// <summary>
		/// Gets or sets the name.
		/// </summary>
		/// <value>The name.</value>
		public string Name
		{
			get
			{
				return this.xName;
			}
			set
			{
				this.xName = value;
			}
		}

		/// <summary>
		/// Gets or sets the comparation object.
		/// </summary>
		/// <value>The comparation object.</value>
		public Comparation Comparation
		{
			get
			{
				return this.xComparation;
			}
			set
			{
				this.xComparation = value;
			}
		}

		/// <summary>
		/// Gets or sets the value.
		/// </summary>
		/// <value>The value.</value>
		public string Value 
		{
			get
			{
				return this.xValue;
			}			
			set
			{
				this.xValue = value;
			}
		}

		/// <summary>
		/// Gets or sets the GUID.
		/// </summary>
		/// <value>The GUID.</value>
		public string GUID
		{
			get
			{
				return this.xGUID;
			}
			set
			{
				this.xGUID = value;
			}
		}
		#endregion

        #region " Serialize & Deserialization "

        /// <summary>
        /// Serializes this SMAPProperty.
        /// </summary>
        /// <param name="xmlParentDoc">Xml parent document.</param>
        /// <returns>xml node.</returns>
        public XmlNode Serialize(XmlDocument xmlParentDoc)
        {
            XmlNode xmlRoot = null;
            XmlNode xmlNode = null;

            //create root node
            xmlRoot = xmlParentDoc.CreateNode(System.Xml.XmlNodeType.Element, XML_SMAPPROP, "");

            //create node "NAME"
            xmlNode = xmlParentDoc.CreateNode(System.Xml.XmlNodeType.Element, XML_NAME, "");
            xmlNode.InnerText = this.xName;
            xmlRoot.AppendChild(xmlNode);

            //create node "SIGN"	
            xmlNode = xmlParentDoc.CreateNode(System.Xml.XmlNodeType.Element, XML_SIGN, "");
            // Writes the enum member name. A value with no name is written as its number, which
            // Enum.Parse can also read back.
            xmlNode.InnerText = this.xComparation.ToString(  );
            xmlRoot.AppendChild(xmlNode);

            //create node "VALUE"	
            xmlNode = xmlParentDoc.CreateNode(System.Xml.XmlNodeType.Element, XML_VALUE, "");
            xmlNode.InnerText = this.xValue;
            xmlRoot.AppendChild(xmlNode);

            //create node "GUID"	
            xmlNode = xmlParentDoc.CreateNode(System.Xml.XmlNodeType.Element, XML_GUID, "");
            xmlNode.InnerText = this.xGUID;
            xmlRoot.AppendChild(xmlNode);

            return xmlRoot;
        }

        /// <summary>
        /// Deserializes the passed node.
        /// </summary>
        /// <param name="Node">Node to deserialize.</param>
        /// <returns>This SMAPProperty.</returns>
        public object Deserialize(XmlNode Node)
        {
            XmlNode xmlChildNode = null;
            int i = 0;

            //Is this node a valid one?
            if (Node.Name == XML_SMAPPROP)
            {
                for (i = 0; i <= Node.ChildNodes.Count - 1; i++)
                {
                    // save child in local
                    xmlChildNode = Node.ChildNodes[i];

                    switch (xmlChildNode.Name)
                    {
                        case XML_NAME:
                            xName = xmlChildNode.InnerText;
                            break;

                        case XML_SIGN:
                            // An empty SIGN element is read as the default Comparation, because
                            // Enum.Parse would throw on an empty string.
                            if (xmlChildNode.InnerText.Length == 0)
                            {
                                xComparation = default(Comparation);
                            }
                            else
                            {
                                // Enum.Parse is case sensitive here and throws ArgumentException
                                // on a name it does not know, which stops the whole load.
                                xComparation = ( Comparation )Enum.Parse( typeof(Comparation), xmlChildNode.InnerText);
                            }
                            break;

                        case XML_VALUE:
                            xValue = xmlChildNode.InnerText;
                            break;

                        case XML_GUID:
                            xGUID = xmlChildNode.InnerText;
                            break;
                    }
                }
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
