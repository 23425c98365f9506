#region " Imports "

using System;
using System.Xml;
using System.Collections;

using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Types;
#endregion

namespace AlleVia.SMAP.Base.Streams
{
	/// <summary>
	/// This class represents a mirror object.
	/// </summary>
	/// <remarks>
	///		<para>
	///		The internal storage of a mirror object are the SMAP-Properties:
	///		</para>
	///		<list type="bullet">
	///			<item><description>Name of part</description></item>
	///			<item><description>Filename of used component class file</description></item>
	///			<item><description>Category</description></item>
	///			<item><description>Symmetry axis</description></item>
	///			<item><description>Property filter values</description></item>
	///			<item><description>Mirror type</description></item>
	///		</list>
	/// </remarks>
	public class MirrorObject: ISerialize
	{
		#region " Declarations "

		#region " Enumerations "

		/// <summary>
		/// Defines the symmetry axis type:
		///		<list type="bullet">
		///			<item>SYMMETRYAXISTYPE.X_AXIS</item>
		///			<item>SYMMETRYAXISTYPE.Y_AXIS</item>
		///			<item>SYMMETRYAXISTYPE.NO_SYMMETRY</item>
		///		</list>
		/// </summary>
		public enum SYMMETRYAXISTYPE
		{
			/// <summary>
			/// These values are written by name, not by number, so renaming them affects stored
			/// files. Renumbering does not.
			/// </summary>
			X_AXIS	= 0,
			Y_AXIS	= 1,
			NO_SYMMETRY	= 2
		}

		#endregion

		#region " Internal constants "

		#region " Protected constants "
		private const  string XML_PARTNAME = "PARTNAME";
		private const  string XML_FILENAME = "FILENAME";
		private const  string XML_CATEGORY = "CATEGORY";
		private const  string XML_MIRRORTYPE = "MIRRORTYPE";
		private const  string XML_SYMMETRYAXIS = "SYMMETRYAXIS";
		private const  string XML_SMAPPROPS = "SMAPPROPS";
		private const  string XML_PARTGUID = "PARTGUID";
		private const  string XML_CATGUID = "CATGUID";
		private const  string XML_VERSION = "VERSION";

		//static variables
		internal const string XML_MIRROR = "MIRROR";
		#endregion

		#endregion
		#endregion

		#region " Internal method and constant declarations "

		#region " Internal variables "
		/// <summary>
		/// The only string field with no initial value: it is null until it is set or read from
		/// PARTNAME.
		/// </summary>
		private string xPartName;
		private string xFileName = "";
		private string xCategory = "";
		private SYMMETRYAXISTYPE xSymmetryAxis;
		/// <summary>
		/// The GUIDs start out as 32 zero characters, which are written unchanged when no GUID is
		/// set.
		/// </summary>
		private string xPartGuid = "00000000000000000000000000000000";
		private string xCatGuid = "00000000000000000000000000000000";
		private string xVersion = "";
		private int xMirrorType;
		private ArrayList xSMAPProperties;
		#endregion

		#endregion

		#region " Constructors and Destructors "

		/// <summary>
		/// Intializes a new instance of the <see cref="MirrorObject"/> class.
		/// </summary>
		public MirrorObject()
		{
			SMAPProperties = new ArrayList();
		}

		#endregion

		#region " Properties "

		/// <summary>
		/// Gets or sets the SMAP properties.
		/// </summary>
		/// <value>The SMAP properties.</value>
		public ArrayList SMAPProperties
		{
			get
			{
				return xSMAPProperties;
			}
			set
			{
				xSMAPProperties = value;
			}
		}

		/// <summary>
		/// Gets or sets the symmetry axis.
		/// </summary>
		/// <value>The symmetry axis.</value>
		public SYMMETRYAXISTYPE SymmetryAxis
		{
			get
			{
				return xSymmetryAxis;
			}
			set
			{
				xSymmetryAxis = value;
			}
		}

		/// <summary>
		/// Gets or sets the mirror category.
		/// </summary>
		/// <value>The mirror category.</value>
		public string FullCategory
		{
			// FullCategory and Category read and write the same field, xCategory.
			get
			{
				return this.xCategory;
			}
			set
			{
				this.xCategory = value;
			}
		}

		/// <summary>
		/// Gets or sets the part GUID.
		/// </summary>
		/// <value>The part GUID.</value>
		public string PartGuid
		{
			get
			{
				return this.xPartGuid;
			}
			set
			{
				xPartGuid = value;
			}
		}

		/// <summary>
		/// Gets or sets the cat GUID.
		/// </summary>
		/// <value>The cat GUID.</value>
		public string CategoryGuid
		{
			get
			{
				return this.xCatGuid;
			}
			set
			{
				xCatGuid = value;
			}
		}

		/// <summary>
		/// Gets or sets the category.
		/// </summary>
		/// <value>The category.</value>
		public string Category
		{
			get
			{
				return this.xCategory;
			}
			set
			{
				this.xCategory = value;
			}
		}

		/// <summary>
		/// Gets or sets the version.
		/// </summary>
		/// <value>The version.</value>
		public string Version
		{
			get
			{
				return this.xVersion;
			}
			set
			{
				this.xVersion = value;
			}
		}

		/// <summary>
		/// Gets or sets the type of the mirror.
		/// </summary>
		/// <value>The type of the mirror.</value>
		public int MirrorType
		{
			get
			{
				return this.xMirrorType;
			}
			set
			{
				this.xMirrorType = value;
			}
		}

		/// <summary>
		/// Gets or sets the name of the part.
		/// </summary>
		/// <value>The name of the part.</value>
		public string PartName
		{
			get
			{
				return this.xPartName;
			}
			set
			{
				this.xPartName = value;
			}
		}

		/// <summary>
		/// Gets or sets the name of the file.
		/// </summary>
		/// <value>The name of the file.</value>
		public string FileName
		{
			get
			{
				return this.xFileName;
			}
			set
			{
				this.xFileName = value;
			}
		}
		#endregion

		#region " Serialization & Deserialization "

		/// <summary>
		/// Serializes this mirror object.
		/// </summary>
		/// <param name="xmlParentDoc">Parent xml document.</param>
		/// <returns>Class representation of xml node.</returns>
		public XmlNode Serialize( XmlDocument xmlParentDoc)
		{
			XmlNode xmlDocumentRoot = null;
			XmlNode xmlNode = null;
			SMAPProperty smapProperty = null;
			int i = 0;

			//create root node
			xmlDocumentRoot = xmlParentDoc.CreateNode( XmlNodeType.Element, XML_MIRROR,"");

			//create node "SYMMETRYAXIS"
			xmlNode = xmlParentDoc.CreateNode( XmlNodeType.Element, XML_SYMMETRYAXIS,"");
			// Convert.ToString on an enum writes its name, for example "Y_AXIS", which Enum.Parse
			// reads back.
			xmlNode.InnerText = System.Convert.ToString( xSymmetryAxis);
			xmlDocumentRoot.AppendChild( xmlNode);

			//create node "PARTNAME"
			xmlNode = xmlParentDoc.CreateNode( XmlNodeType.Element, XML_PARTNAME,"");
			xmlNode.InnerText = xPartName;
			xmlDocumentRoot.AppendChild( xmlNode);

			//create node "FILENAME"
			xmlNode = xmlParentDoc.CreateNode( XmlNodeType.Element, XML_FILENAME,"");
			xmlNode.InnerText = xFileName;
			xmlDocumentRoot.AppendChild( xmlNode);

			//create node "CATEGORY"
			xmlNode = xmlParentDoc.CreateNode( XmlNodeType.Element, XML_CATEGORY,"");
			xmlNode.InnerText = xCategory;
			xmlDocumentRoot.AppendChild( xmlNode);
			
			//create node "PARTGUID"
			xmlNode = xmlParentDoc.CreateNode( XmlNodeType.Element, XML_PARTGUID,"");
			xmlNode.InnerText = xPartGuid;
			xmlDocumentRoot.AppendChild( xmlNode);

			//create node "CATGUID"
			xmlNode = xmlParentDoc.CreateNode( XmlNodeType.Element, XML_CATGUID,"");
			xmlNode.InnerText = xCatGuid;
			xmlDocumentRoot.AppendChild( xmlNode);

			//create node "VERSION"
			xmlNode = xmlParentDoc.CreateNode( XmlNodeType.Element, XML_VERSION,"");
			xmlNode.InnerText = xVersion;
			xmlDocumentRoot.AppendChild( xmlNode);			
	
			//create node "MIRRORTYPE"
			xmlNode = xmlParentDoc.CreateNode( XmlNodeType.Element, XML_MIRRORTYPE,"");
			xmlNode.InnerText = System.Convert.ToString( xMirrorType);
			xmlDocumentRoot.AppendChild( xmlNode);

			//does mirror contain SMAP Properties 
			if ( SMAPProperties.Count > 0)
			{
				//create branch for "SMAPPROPERTIES"
				xmlNode = xmlParentDoc.CreateNode( XmlNodeType.Element, XML_SMAPPROPS,"");
				xmlDocumentRoot.AppendChild( xmlNode);

				//save all smap properties in xml node
				for( i = 0; i <= SMAPProperties.Count - 1; i++)
				{
					smapProperty = ( SMAPProperty)SMAPProperties[ i];
					xmlNode.AppendChild( smapProperty.Serialize( xmlParentDoc));
				}
			}

			return xmlDocumentRoot;
		}
		
		/// <summary>
		/// Deserializes the passed node.
		/// </summary>
		/// <param name="Node">Node to deserialize.</param>
		/// <returns>Mirror object</returns>
		public object Deserialize( XmlNode Node)
		{
			XmlNode xmlChildNode = null;
			int i = 0;
			int j = 0;
			SMAPProperty smapProperty;

			//Is this node valid?
			if( Node.Name == XML_MIRROR)
			{
				//hold all mirror object Child Nodes
				for( i = 0; i <= Node.ChildNodes.Count - 1; i++)
				{
					//save child in local
					xmlChildNode = Node.ChildNodes[ i];

					//Check child node name
					switch ( xmlChildNode.Name)
					{
						case XML_FILENAME:
							xFileName = xmlChildNode.InnerText;
							break;

						case XML_CATEGORY:
							xCategory = xmlChildNode.InnerText;
							break;

						case XML_CATGUID:
							xCatGuid = xmlChildNode.InnerText;
							break;

						case XML_PARTGUID:
							xPartGuid = xmlChildNode.InnerText;
							break;

						case XML_VERSION:
							xVersion = xmlChildNode.InnerText;
							break;

						case XML_PARTNAME:
							xPartName = xmlChildNode.InnerText;
							break;

						case XML_MIRRORTYPE:
							// ToInt32 throws on text that is empty or not a number.
							xMirrorType = System.Convert.ToInt32( xmlChildNode.InnerText);
							break;

						case XML_SYMMETRYAXIS:
							// Enum.Parse accepts a name or a number and throws on anything else,
							// so a bad SYMMETRYAXIS stops the load.
							xSymmetryAxis = ( SYMMETRYAXISTYPE)Enum.Parse( typeof( SYMMETRYAXISTYPE), xmlChildNode.InnerText);
							break;

						case XML_SMAPPROPS:
							j = 0;
							for( j = 0; j <= xmlChildNode.ChildNodes.Count - 1; j++)
							{
								smapProperty = new SMAPProperty();
								smapProperty = ( SMAPProperty) smapProperty.Deserialize( xmlChildNode.ChildNodes[ j]);
								
								//is reference valid?
								if ( smapProperty != null)
								{
									SMAPProperties.Add( smapProperty);
								}
							}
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
