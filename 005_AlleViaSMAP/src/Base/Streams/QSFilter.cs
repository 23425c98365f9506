#region "imports"

using System;
using System.Xml;
using System.Collections;
using Base = AlleVia.SMAP.Base;

#endregion

namespace AlleVia.SMAP.Base.Streams
{
	/// <summary>
	/// This class represents a QuickStart filter object.
	/// </summary>
	/// <remarks>
	///     The internal storage of a filter is:
	///     <list type="bullet">
	///     <item><description>Partname</description></item>
	///     <item><description>Filename of steelproject component class file</description></item>
	///     <item><description>Category of shape</description></item>
	///     <item><description>Filter type (ie. negative or positive)</description></item>
	///     <item><description>SMAP properties</description></item>
	///     </list>
	/// </remarks>
	internal class QSFilter: Base.ISerialize
	{
		#region " External method and constant declarations "
		#region " Enumerations "

		/// <summary>
		/// Defines the filter type:
		///		<list type="bullet">
		///			<item>FILTER_TYPE.POSITIVE</item>
		///			<item>FILTER_TYPE.NEGATIVE</item>
		///		</list>
		/// </summary>
		public enum FILTER_TYPE
		{
			/// <summary>
			/// The values are written to XML as integers, 1 and 0, so renumbering them breaks
			/// existing files.
			/// </summary>
			POSITIVE =	1,
			NEGATIVE =	0
		}
		#endregion
		#endregion

		#region " Internal method and constant declarations "
		#region " Internal vars "

		/// <summary>
		/// xSMAPProperties has no type checks. Serialize casts each item to SMAPProperty and throws
		/// InvalidCastException on anything else.
		/// </summary>
		private	System.Collections.ArrayList xSMAPProperties;
		/// <summary>
		/// The keys are Common.Language values and the values are text for each language. Each
		/// language is written as an element named by LocalLRS.LangToSymbol.
		/// </summary>
		private System.Collections.Hashtable xCategoryTable;
		private System.Collections.Hashtable xPartNameTable;
		private FILTER_TYPE xFilterType;

		#endregion

		#region " Internal constants "
		private const string XML_CATEGORYTABLE =	"CATEGORYTABLE";
		private const string XML_PARTNAMETABLE =	"PARTNAMETABLE";
		private const string XML_QSFILTER =			"QSFILTER";
		private const string XML_CATEGORY =			"CATEGORY";
		private const string XML_SMAPPROPS =			"SMAPPROPS";
		private const string XML_PARTNAME =			"PARTNAME";
		private const string XML_FILENAME =			"FILENAME";
		private const string XML_FILTERTYPE =			"FILTERTYPE";

		#endregion

		#region " Internal variables "
		private string xCategory = "";
		private string xPartName = "";
		private string xFileName = "";
		#endregion
		#endregion

		#region " Constructors and Destructors "

		/// <summary>
		/// Standard constructor
		/// </summary>
		public QSFilter()
		{
			// The setter is used for the first value, so the property and the field hold the same
			// list.
			SMAPProperties = new ArrayList();
			xPartNameTable = new Hashtable();
			xCategoryTable = new Hashtable();
			// A filter is positive unless stated otherwise, and a FILTERTYPE element missing from
			// the XML keeps it positive.
			xFilterType = FILTER_TYPE.POSITIVE;
		}

		/// <summary>
		/// Standard constructor with extra vars
		/// </summary>
		public QSFilter( string Partname, string FileName, string Category)
		{
			SMAPProperties = new ArrayList();
			xPartNameTable = new Hashtable();
			xCategoryTable = new Hashtable();
			xFilterType = FILTER_TYPE.POSITIVE;
			xPartName = Partname;
			xFileName = FileName;
			this.xCategory = Category;
		}

		/// <summary>
		/// Standard constructor with extra vars
		/// </summary>
		public QSFilter( string Partname, string FileName, string Category, FILTER_TYPE FilterType)
		{
			SMAPProperties = new ArrayList();
			xPartNameTable = new Hashtable();
			xCategoryTable = new Hashtable();
			xFilterType = FilterType;
			xPartName = Partname;
			xFileName = FileName;
			this.xCategory = Category;
		}

		#endregion

		#region " Public property implementations "

		/// <summary>
		/// Gets or sets the SMAP properties.
		/// </summary>
		/// <value>The SMAP properties.</value>

		public System.Collections.ArrayList SMAPProperties
		{
			get
			{
				return this.xSMAPProperties;
			}
			set
			{
				xSMAPProperties = value;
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
		/// Gets or sets the type of the filter.
		/// </summary>
		/// <value>The type of the filter.</value>
		public FILTER_TYPE FilterType
		{
			get
			{
				return this.xFilterType;
			}
			set
			{
				this.xFilterType = value;
			}
		}

		#endregion 

		#region " Serialization & Deserialization "

		/// <summary>
		/// Serializes this filter.
		/// </summary>
		/// <param name="xmlParentDoc">Xml parent document.</param>
		/// <returns>Class representation of xml node.</returns>
		public XmlNode Serialize( XmlDocument xmlParentDoc)
		{
			XmlNode xmlDocumentRoot = null;
			XmlNode xmlNode = null;
			XmlNode xmlNodeList = null;
			SMAPProperty smapProperty = null;
			DictionaryEntry xlangProperty = new DictionaryEntry();
			int i = 0;

			//create root node
			xmlDocumentRoot = xmlParentDoc.CreateNode( System.Xml.XmlNodeType.Element, XML_QSFILTER,"");

			//create branch for "CATEGORYTABLE"
			xmlNode = xmlParentDoc.CreateNode( System.Xml.XmlNodeType.Element, XML_CATEGORYTABLE,"");
			xmlDocumentRoot.AppendChild( xmlNode);

			//scan through all category table items
			foreach( object _LoopForEachObj in xCategoryTable)
			{
				xlangProperty = ( DictionaryEntry)_LoopForEachObj;

				// The cast requires every key to be a Common.Language; other keys throw
				// InvalidCastException.
				xmlNodeList = xmlParentDoc.CreateNode( System.Xml.XmlNodeType.Element, Base.LocalLRS.LangToSymbol((Common.Language) xlangProperty.Key),"");
				xmlNodeList.InnerText = System.Convert.ToString( xlangProperty.Value );
				xmlNode.AppendChild( xmlNodeList);
			}

			//create branch for "PARTNAMETABLE"
			xmlNode = xmlParentDoc.CreateNode( System.Xml.XmlNodeType.Element, XML_PARTNAMETABLE,"");
			xmlDocumentRoot.AppendChild( xmlNode);

			//scan through all Partnames table items
			foreach( object _LoopForEachObj in xPartNameTable)
			{
				xlangProperty = ( DictionaryEntry)_LoopForEachObj;

				xmlNodeList = xmlParentDoc.CreateNode( System.Xml.XmlNodeType.Element, Base.LocalLRS.LangToSymbol((Common.Language) xlangProperty.Key),"");
				xmlNodeList.InnerText = System.Convert.ToString( xlangProperty.Value );
				xmlNode.AppendChild( xmlNodeList);
			}

			//create node "FILTER TYPE"
			xmlNode = xmlParentDoc.CreateNode( System.Xml.XmlNodeType.Element, XML_FILTERTYPE,"");
			// The enum is written as its number, for example POSITIVE as "1". Deserialize casts
			// the number back.
			xmlNode.InnerText = System.Convert.ToString( System.Convert.ToInt32( xFilterType));
			xmlDocumentRoot.AppendChild( xmlNode);

			//create node "CATEGORY"
			xmlNode = xmlParentDoc.CreateNode( System.Xml.XmlNodeType.Element, XML_CATEGORY,"");
			xmlNode.InnerText = System.Convert.ToString( this.xCategory);
			xmlDocumentRoot.AppendChild( xmlNode);

			//create node "FILENAME"
			xmlNode = xmlParentDoc.CreateNode( System.Xml.XmlNodeType.Element, XML_FILENAME,"");
			xmlNode.InnerText = xFileName;
			xmlDocumentRoot.AppendChild( xmlNode);

			//create node "PARTNAME"
			xmlNode = xmlParentDoc.CreateNode( System.Xml.XmlNodeType.Element, XML_PARTNAME,"");
			xmlNode.InnerText = xPartName;
			xmlDocumentRoot.AppendChild( xmlNode);

			//create branch for "SMAPPROPERTIES"
			xmlNode = xmlParentDoc.CreateNode( System.Xml.XmlNodeType.Element, XML_SMAPPROPS,"");
			xmlDocumentRoot.AppendChild( xmlNode);

			//scan through all SMAP properties
			for( i = 0; i <= this.SMAPProperties.Count - 1; i++)
			{
				smapProperty = ( SMAPProperty) SMAPProperties[ i];
				xmlNode.AppendChild( smapProperty.Serialize( xmlParentDoc));
			}

			return xmlDocumentRoot;
		}

		/// <summary>
		/// Deserializes the passed node.
		/// </summary>
		/// <param name="Node">Node to deserialize.</param>
		/// <returns>This enity.</returns>
		public object Deserialize( XmlNode Node)
		{
			// Tables and lists are added to, not replaced, so reading into a filter that already
			// holds data leads to duplicates.
			XmlNode xmlChildNode = null;
			XmlNode xmlChildNode1 = null;
			int i = 0;
			int j = 0;
			int k = 0;
			SMAPProperty smapProperty;

			//Is this node valid?
			if ( Node.Name == XML_QSFILTER)
			{
				//loop through QSFilter childs
				for( i = 0; i <= Node.ChildNodes.Count - 1; i++)
				{
					// save child in local
					xmlChildNode = Node.ChildNodes[ i];

					switch ( xmlChildNode.Name)
					{
						case XML_CATEGORYTABLE:
							//loop through filter childs
							for( j = 0; j <= xmlChildNode.ChildNodes.Count - 1; j++)
							{
								//scan through all category table items
								xmlChildNode1 = xmlChildNode.ChildNodes[ j];
								// Hashtable.Add throws ArgumentException on a duplicate key. If
								// two elements map to the same language, deserialization fails.
								xCategoryTable.Add( Base.LocalLRS.LangFromSymbol(xmlChildNode1.Name), xmlChildNode1.InnerText);
							}
							break;

						case XML_PARTNAMETABLE:
							//loop through filter childs
							for( j = 0; j <= xmlChildNode.ChildNodes.Count - 1; j++)
							{
								//scan through all Partnames table items
								xmlChildNode1 = xmlChildNode.ChildNodes[j];
								xPartNameTable.Add( Base.LocalLRS.LangFromSymbol( xmlChildNode1.Name), xmlChildNode1.InnerText);
							}
							break;

						case XML_FILENAME:
							xFileName = xmlChildNode.InnerText;
							break;

						case XML_CATEGORY:
							xCategory =  xmlChildNode.InnerText;
							break;

						case XML_FILTERTYPE:
							// Any integer is accepted, so a value other than 0 or 1 gives an enum
							// value with no name and no error.
							xFilterType =  ( FILTER_TYPE)System.Convert.ToInt32( xmlChildNode.InnerText);
							break;

						case XML_PARTNAME:
							xPartName =  xmlChildNode.InnerText;
							break;

						case XML_SMAPPROPS:
							k = 0;
							for( k = 0; k <=xmlChildNode.ChildNodes.Count - 1; k++)
							{
								smapProperty = new SMAPProperty();
								// Children that are not SMAPPROP elements return null and are
								// skipped.
								smapProperty = ( SMAPProperty) smapProperty.Deserialize(xmlChildNode.ChildNodes[k]);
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
