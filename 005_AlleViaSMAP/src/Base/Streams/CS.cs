#region " Imports "

using System;
using System.Collections;
using System.Xml;

using AlleVia.SMAP.Base;

#endregion

namespace AlleVia.SMAP.Base.Streams
{
	/// <summary>
	/// This class represents a coordination system object.
	/// </summary>
	[Serializable()]
	public class CS: ISerialize
	{
		#region " Declarations "

		#region " Private "
		/// <summary>
		/// Only CSStream sets the parent, so a CS created on its own has a null ParentStream until
		/// it is added to a stream.
		/// </summary>
		internal void SetParent( CSStream Parent)
		{
			xParentStream = Parent;
		}
		protected Position xPosition;
		protected Height xHeight;
		protected int xIndex;
		protected System.Collections.ArrayList xQSFilters;
		protected CS.CRelSMAPProps xRelatedSMAPProperties;
		protected CSStream xParentStream;

		//external constants
		public const string CS_INDEX_DELIMITER = "_";

		protected internal const string XML_CS = "CS";
		protected const string XML_QSFILTERS = "QSFILTERS";
		protected const string XML_FULLNAME = "FULLNAME";
		protected const string XML_NAME = "NAME";
		protected const string XML_TYPE = "TYPE";
		protected const string XML_POSITION = "POSITION";
		protected const string XML_HEIGHT = "HEIGHT";
		protected const string XML_INDEX = "INDEX";

		#endregion

		#region " Protected "

		//internal storage
		protected string xFullName = "";
		protected string xName = "";
		protected string xType = "";

		#endregion

		#endregion

		#region " Constructors and Destructors "

		/// <summary>
		/// Standard Constructor
		/// </summary>
		public CS()
		{
			// All four members are created here so Deserialize can add to them and call into them
			// without null checks.
			xRelatedSMAPProperties = new CRelSMAPProps();
			xQSFilters = new System.Collections.ArrayList();
			xPosition = new Position();
			xHeight = new Height();
		}

		/// <summary>
		/// The trailing index is stripped from FullName at once, so Name and DispName hold a value
		/// from construction on.
		/// </summary>
		public CS( string FullName)
		{
			xRelatedSMAPProperties = new CRelSMAPProps();
			xQSFilters = new System.Collections.ArrayList();
			xPosition = new Position();
			xHeight = new Height();
			// FullName must be set before AssignCSName, because the short name is derived from it.
			this.xFullName = FullName;
			AssignCSName ();
		}

		#endregion

		#region " Public property implementations "

		public int Index
		{
			get
			{
				return xIndex;
			}
			set
			{
				this.xIndex = value;
			}
		}

		[System.ComponentModel.Browsable( false)]
		public CSStream ParentStream
		{
			get
			{
				return xParentStream;
			}
		}

		/// <summary>
		/// Gets or sets the CS filters.
		/// </summary>
		/// <value>The CS filters.</value>
		public System.Collections.ArrayList QSFilters
		{
			get
			{
				return xQSFilters;
			}
			set
			{
				xQSFilters = value;
			}
		}

		/// <summary>
		/// Gets or sets the full name of the CS.
		/// </summary>
		/// <value>The full name of the CS.</value>
		public string FullName
		{
			get
			{
				return this.xFullName;
			}
			set
			{
				this.xFullName = value;
				// Every change of the full name recomputes the short name, so the two never drift
				// apart.
				AssignCSName ();
			}
		}

		public string DispName
		{
			get
			{
				return xName;
			}
		}

		/// <summary>
		/// Gets the name of the CS.
		/// </summary>
		/// <value>The name of the CS.</value>
		public string Name
		{
			get
			{
				// Name is the upper-cased short name and suits comparisons; DispName keeps the
				// original case for display.
				return this.xName.ToUpper();
			}
		}

		/// <summary>
		/// Gets or sets the CS type.
		/// </summary>
		/// <value>The CS type.</value>
		public string Type
		{
			get
			{
				return this.xType;
			}
			set {this.xType = value;}
		}

		/// <summary>
		/// Gets or sets the CS position.
		/// </summary>
		/// <value>The CS position.</value>
		public Position Position
		{
			get
			{
				return this.xPosition;
			}
			set
			{
				xPosition = value;
			}
		}

		/// <summary>
		/// Gets or sets the CS height.
		/// </summary>
		/// <value>The CS height.</value>
		public Height Height
		{
			get 
			{
				return this.xHeight;
			}
			set
			{
				xHeight = value;
			}
		}

		/// <summary>
		/// Gets the related SMAP properties.
		/// </summary>
		/// <value>The related SMAP properties.</value>
		public CRelSMAPProps RelatedSMAPProperties
		{
			get
			{
				return this.xRelatedSMAPProperties;
			}
			set {this.xRelatedSMAPProperties = value;}
		}

		#endregion

		#region " Serialize & Deserialization "

		/// <summary>
		/// Serializes this CS.
		/// </summary>
		/// <param name="xmlParentDoc">Parent xml doc.</param>
		/// <returns></returns>
		public XmlNode Serialize( XmlDocument xmlParentDoc)
		{
			XmlNode xmlCSNode = null;
			XmlNode xmlNode = null;
			XmlNode xmlNodeList = null;
			QSFilter csFilter =	null;
			SMAPProperty relatedSMAPProperty = null;
			int i = 0;

			//create node for this CS
			xmlCSNode = xmlParentDoc.CreateNode( System.Xml.XmlNodeType.Element, XML_CS,"");

            //create "FULLNAME" node
            xmlNode = xmlParentDoc.CreateNode( System.Xml.XmlNodeType.Element, XML_FULLNAME,"");
            xmlNode.InnerText = this.xFullName;
            xmlCSNode.AppendChild( xmlNode);

			// create "NAME" node
			xmlNode = xmlParentDoc.CreateNode( System.Xml.XmlNodeType.Element, XML_NAME,"");
			xmlNode.InnerText = this.xName;
			xmlCSNode.AppendChild( xmlNode);

			// create "TYPE" node
			xmlNode = xmlParentDoc.CreateNode( System.Xml.XmlNodeType.Element, XML_TYPE,"");
			xmlNode.InnerText = xType;
			xmlCSNode.AppendChild( xmlNode);

			// create "INDEX" node
			xmlNode = xmlParentDoc.CreateNode( System.Xml.XmlNodeType.Element, XML_INDEX,"");
			xmlNode.InnerText = System.Convert.ToString( xIndex);
			xmlCSNode.AppendChild( xmlNode);

			//create "HEIGHT" node
			xmlCSNode.AppendChild( xHeight.Serialize( xmlParentDoc));

			//create "POSITION" node
			xmlCSNode.AppendChild( xPosition.Serialize( xmlParentDoc));

			//create "QUICKSTART-FILTERS" node
			xmlNodeList = xmlParentDoc.CreateNode( System.Xml.XmlNodeType.Element, XML_QSFILTERS,"");
			// The QSFILTERS element is written even when the list is empty, so readers always find
			// it.
			xmlCSNode.AppendChild( xmlNodeList);

			//create "QUICKSTART-FILTER" node
			for( i = 0; i <= xQSFilters.Count - 1; i++)
			{
				csFilter = ( QSFilter)xQSFilters[i];
				xmlNodeList.AppendChild( csFilter.Serialize( xmlParentDoc));
			}
		
            // create SMAP properties
            for ( i=0; i<=xRelatedSMAPProperties.Count-1; i++ )
            {
                relatedSMAPProperty = (SMAPProperty)xRelatedSMAPProperties[i];
                xmlCSNode.AppendChild(relatedSMAPProperty.Serialize(xmlParentDoc));
            }

			return xmlCSNode;
		}

		/// <summary>
		/// Deserializes the passed node.
		/// </summary>
		/// <param name="Node">Node to deserialize.</param>
		/// <returns>This CS.</returns>
		public object Deserialize( XmlNode Node)
		{
			// Deserialize fills this instance in place and adds to its existing collections, so
			// calling it twice on one object duplicates filters and properties.
			XmlNode xmlChildNode = null;
			SMAPProperty relatedSMAPProperty = null;
			int i = 0;
			int j = 0;
			QSFilter csFilter = null;

			//Is this node valid?
			if ( Node.Name == XML_CS)
			{
				// scan through CS childs
				for( i = 0; i <= Node.ChildNodes.Count - 1; i++)
				{
					// save child in local
					xmlChildNode = Node.ChildNodes[i];

					switch ( xmlChildNode.Name)
					{
						case XML_FULLNAME:
							xFullName = xmlChildNode.InnerText;									
							break;
						case XML_NAME:
							this.xName = xmlChildNode.InnerText;									
							break;
						case XML_TYPE:
							this.xType = xmlChildNode.InnerText;									
							break;
						case "SMAPPROP":		
							relatedSMAPProperty = new SMAPProperty();
							xRelatedSMAPProperties.Add (( SMAPProperty)relatedSMAPProperty.Deserialize( xmlChildNode));						
							break;
						case XML_INDEX:
							// Convert.ToInt32 throws FormatException on a non-numeric INDEX and
							// OverflowException on values outside the int range.
							xIndex = System.Convert.ToInt32( xmlChildNode.InnerText);
							break;
						case XML_QSFILTERS:
							//loop through all QuickStart childs
							for( j = 0; j <= xmlChildNode.ChildNodes.Count - 1; j++)
							{
								//save child in local
								csFilter = new QSFilter();
								csFilter = ( QSFilter)csFilter.Deserialize( xmlChildNode.ChildNodes[j]);
								// Children that are not QSFILTER elements deserialize to null and
								// are skipped.
								if ( csFilter != null)
								{
									this.QSFilters.Add( csFilter);
								}
							}
							break;
						case XML_POSITION:
							xPosition.Deserialize( xmlChildNode);
							break;
						case XML_HEIGHT:
							xHeight.Deserialize( xmlChildNode);
							break;

						default:
							break;
					}
				}
				// Runs after all children are read, so the short name follows FULLNAME even if a
				// NAME element was also stored.
				AssignCSName();
				return this;
			}
			else
			{
				return null;
			}
		}
		/// <summary>
		/// Gets the name from full name by stripping a trailing index.
		/// </summary>
		/// <param name="sFullName">Full name of the CS.</param>
		/// <returns>The name without its index.</returns>
		public static string GetNameFromFullName ( string sFullName )
		{
			System.Text.RegularExpressions.Match nameMatch;

			//strip a trailing index like "_1", "#2" or "(3)"
			nameMatch = System.Text.RegularExpressions.Regex.Match( sFullName, "(?<name>.*)[_|#|\\|(|\\s]\\d+[)]?$");
			if ( nameMatch.Success)
			{
				// Groups[1] is the named group "name", because it is the only group in the
				// pattern.
				return nameMatch.Groups[1].Value;
			}
			return sFullName;
		}

		/// <summary>
		/// Assigns the CS name.
		/// </summary>
		private void AssignCSName()
		{
			this.xName = GetNameFromFullName( xFullName);
		}
		#endregion
		#region CRelSMAPProps Class (shadowing CollectionBaseClass)
		/// <summary>
		/// Strongly typed collection of the SMAP properties related to a CS.
		/// </summary>
		/// <remarks>
		/// Derived from the base class <see cref="CollectionBase"/>.
		/// </remarks>
		public class CRelSMAPProps : CollectionBase
		{
            public SMAPProperty this[int index]
            {
                get
                {
                    try
                    {
                        // An index out of range returns null instead of throwing, so callers have
                        // to check for null.
                        return (SMAPProperty)List[index];
                    }
                    catch (Exception)
                    {
                        return null;
                    }
                }
                set { List[index] = value; }
            }
			/// <summary>Appends an SMAP property.</summary>
			/// <exception cref="System.ArgumentException">The value is not of type SMAPProperty.</exception>
			/// <seealso cref="Insert"/>
			/// <seealso cref="Remove"/>
			public int  Add(SMAPProperty value) 
            { return List.Add(value); }

			/// <summary>Returns the index of an SMAP property.</summary>
			public int IndexOf(SMAPProperty value) 
            { return List.IndexOf(value); }

			/// <summary>Inserts an SMAP property at the given index.</summary>
			public void Insert(int index, SMAPProperty value)
            { List.Insert(index,value); }

			/// <summary>Removes an SMAP property.</summary>
			public void Remove(SMAPProperty value) 
            { List.Remove(value); }

			/// <summary>Determines whether the SMAP property is in the collection.</summary>
			public bool Contains(SMAPProperty value)
            { return List.Contains(value); }

			/// <summary>Performs additional custom processes after inserting a
			/// new element into the CollectionBase instance.</summary>
            protected override void OnInsert(int index, object value) { }

			/// <summary>Performs additional custom processes when removing
			/// an element from the CollectionBase instance.</summary>
            protected override void OnRemove(int index, object value) 
            {}

			/// <summary>Performs additional custom processes after setting a
			/// element value in the CollectionBase instance.</summary>
			protected override void OnSet(int index, object oldValue, 
				object newValue) 
            {}

			/// <summary>Performs additional custom processes when validating
			/// a value.</summary>
			/// <remarks>
			/// We check for the type SMAPProperty.</remarks>
			protected override void OnValidate(object value)
			{
				// The check is for the exact type, so instances of a subclass of SMAPProperty are
				// rejected as well.
				if (value.GetType() != typeof(SMAPProperty)) 
                {
					throw new ArgumentException("value must be of type SMAPProperty.", "value");
                }
			}

			/// <summary>Returns a seperate instance of this class holding
			/// the same elements.</summary>
			public CRelSMAPProps CopyMe()
			{
				CRelSMAPProps copyMe = new CRelSMAPProps();
				// The copy is shallow: both collections hold the same SMAPProperty instances.
				foreach (SMAPProperty myValue in List)
					copyMe.Add(myValue);
				return copyMe;
			}
		} 
		#endregion
	}
}
