/*
 * Holds a document's coordinate systems, global filters and mirror settings, and converts them to
 * and from a CSSTREAM XML element. Serialize writes a version attribute, then the mirror, then a
 * GLOBALCSFILTERS element holding each filter, then one child per coordinate system. Deserialize
 * reads the same element names back in whatever order they appear. Deserialize adds to the
 * collections already held rather than replacing them. Read, Write and Remove go through
 * PDMCad.CADMaster, keyed by the file name they are given.
 */
using System;
using System.Collections;
using System.Xml;
using AlleVia.Common;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Unicad;
using VBCom = Microsoft.VisualBasic;


namespace AlleVia.SMAP.Base.Streams
{
	/// <summary>
	/// Coordinate system stream with Xml support.
	/// </summary>
	public class CSStream : AlleVia.SMAP.Base.ISerialize
	{
		#region Variables
		/// <summary>
		/// Visual Basic collection of CS objects keyed by FullName; its indices run from 1 to
		/// Count.
		/// </summary>
		protected             VBCom.Collection          xCSystems;
		protected             MirrorObject              xMirror;
		protected             System.Collections.ArrayList xGlobalQSFilters;
		#endregion
		#region Constants
		/// <summary>
		/// Property Name to be used with CSS streams
		/// </summary>
		public const  string                            CSSTREAM_PROPERTY_NAME = "CSSTREAM";

		protected const string                        XML_CSSTREAM = "CSSTREAM";
		protected const string                        XML_VERSION = "Version";
		/// <summary>
		/// Value written into the Version attribute; Deserialize never reads it back.
		/// </summary>
		protected const string                        XML_VERNR = "4.5";
		protected const string                        XML_GLOBALCSFILTERS = "GLOBALCSFILTERS";
		#endregion

        /// <summary>
        /// Kept only for the ReadFromFile property; nothing in this class reads it.
        /// </summary>
        protected string                              xsReadFromFile = "";

		#region Constructors
        /// <summary>
        /// Starts with empty collections and a new MirrorObject, so Serialize works on a fresh
        /// stream without any further setup.
        /// </summary>
        public CSStream(string ReadFromFile = "")
        {
          
            xsReadFromFile = ReadFromFile;
            CSystems = new VBCom.Collection();
            xGlobalQSFilters = new ArrayList();
            xMirror = new MirrorObject();       
        }
		#endregion

        public string ReadFromFile
        {
            get{ return xsReadFromFile; }
            set{ xsReadFromFile = value; }
        }


		#region Properties
		public  VBCom.Collection CSystems
		{
			set
			{
				xCSystems = value;
			}
			get
			{
				return xCSystems;
			}
		}
		public  ArrayList        GlobalQSFilters
		{
			set
			{
				xGlobalQSFilters = value;
			}
			get
			{
				return xGlobalQSFilters;
			}
		}
		public  MirrorObject     Mirror
		{
			set
			{
				xMirror = value;
			}
			get
			{
				return xMirror;
			}
		}
		#endregion

		#region Xml serialization
		/// <summary>
		/// Builds a new document that holds only the CSSTREAM element, with whitespace preserved.
		/// </summary>
		public  XmlDocument                   XMLSerialization()
		{
			XmlNode                           xmlRootNode;
			XmlDocument                       xmlDoc;
		
			xmlDoc = new XmlDocument();
			xmlDoc.PreserveWhitespace = true;
			xmlRootNode = Serialize(xmlDoc);
			xmlDoc.AppendChild(xmlRootNode);

			return xmlDoc;
		}
		/// <summary>
		/// A null SourceXMLDOM also ends in the catch, so that case returns null too.
		/// </summary>
		public  CSStream                      XMLDeserialization(ref XmlDocument SourceXMLDOM)
		{//was: XMLDeserialization(XmlDocument)--but this doesn't work with late binding!
		
			XmlNode xmlRootNode = null;
			try
			{
				// The document element is taken as the root. An empty document returns null.
				xmlRootNode = SourceXMLDOM.DocumentElement;
				if( xmlRootNode == null ) return null;
			}
			catch
			{
				return null;
			}
		
			// Child elements are added to the current collections. An exception from Deserialize,
			// such as one for a duplicate key, reaches the caller.
			Deserialize(xmlRootNode);

			return this;
		}
		/// <summary>
		/// Malformed text makes LoadXml throw to the caller. Otherwise this stream is returned,
		/// even when the document has no root element.
		/// </summary>
		public  CSStream                      XMLDeserialization(ref string SourceXMLString)
		{//was: XMLDeserialization(String)--but this doesn't work with late binding!
	
			XmlDocument xmlDoc;
			xmlDoc = new XmlDocument();
			xmlDoc.LoadXml(SourceXMLString);
			XMLDeserialization(ref xmlDoc);
			return this;
		}
		/// <summary>
		/// xmlParentDoc serves both as the factory for the new nodes and as the parent the CSSTREAM
		/// element is appended to.
		/// </summary>
		public  XmlNode                    Serialize(System.Xml.XmlDocument xmlParentDoc)
		{
			XmlNode                        xmlNod = null; 
			XmlNode                        xmlCs = null;
			XmlNode                        xmlQSFilters = null;
			AlleVia.SMAP.Base.Streams.CS   oCS = null;
			QSFilter                       oQSFilter = null;
			XmlAttribute                   Att = null;
			int                            Key;
			// Create the node
			xmlNod = xmlParentDoc.CreateNode( XmlNodeType.Element, XML_CSSTREAM, "" );
			Att = xmlParentDoc.CreateAttribute( XML_VERSION );
			Att.InnerText = XML_VERNR;
			xmlNod.Attributes.Append( Att );
			xmlParentDoc.AppendChild( xmlNod );
			// xlmDoc is the parent xml document
			xmlNod.AppendChild( xMirror.Serialize( xmlParentDoc ) );
			// QSSFilters
			xmlQSFilters = xmlParentDoc.CreateNode( System.Xml.XmlNodeType.Element, "GLOBALCSFILTERS", "" );
			xmlNod.AppendChild( xmlQSFilters );
			// The filter list is zero-based, so indices run from 0 to Count - 1; each filter
			// serializes itself.
			for( Key = 0; Key <= xGlobalQSFilters.Count - 1; Key++ )
			{
				oQSFilter = (QSFilter)xGlobalQSFilters[Key];
				xmlQSFilters.AppendChild( oQSFilter.Serialize( xmlParentDoc ) );			
			}
			// CS....
			for( Key = 1; Key <= CSystems.Count; Key++ )
			{
				// The Visual Basic collection is one-based, so this loop runs from 1 to Count.
				oCS = (CS)CSystems[Key];
				xmlNod.AppendChild( oCS.Serialize( xmlParentDoc ) );
			}
			return xmlNod;
		} 
		/// <summary>
		/// Dispatches on each child's name. CS elements become coordinate systems, GLOBALCSFILTERS
		/// children become filters, and MIRROR replaces the mirror; any other name is skipped. The
		/// method returns this in every case where it completes.
		/// </summary>
		public  object                          Deserialize(XmlNode Node)
		{
			int                                 iNodes;
			AlleVia.SMAP.Base.Streams.CS        oCS = null;
			MirrorObject                        oMirror = null;
			XmlNode                             childNod;
			int                                 iQSF;
			QSFilter                            oQSFilter = null;

			//check node type
			for( iNodes = 0; iNodes <= Node.ChildNodes.Count - 1; iNodes++ )
			{				
				childNod = Node.ChildNodes[iNodes];							 

				switch( childNod.Name )
				{
					case "CS":
						childNod = Node.ChildNodes[iNodes];			
						oCS = new AlleVia.SMAP.Base.Streams.CS();
						oCS = (AlleVia.SMAP.Base.Streams.CS)oCS.Deserialize( childNod );
						// A CS that fails to deserialize is skipped.
						if( oCS == null ) continue;						
						try
						{
							oCS.SetParent(this);
							// FullName is the key, so a second system with the same name makes Add
							// throw. Any failure in this block is rethrown as a plain Exception
							// with the key-exists message.
							xCSystems.Add( oCS, oCS.FullName, null, null );
						}
						catch
						{
							throw new Exception( "Key allready exists." );
						}						
						break;
					case XML_GLOBALCSFILTERS:
						iQSF = 0;					
						while( iQSF <= childNod.ChildNodes.Count - 1 )
						{							
							oQSFilter = new QSFilter();
							XmlNode childNode1 = childNod.ChildNodes[iQSF];
							oQSFilter = (QSFilter)oQSFilter.Deserialize( childNode1 );
							// Filters that deserialize to null are dropped.
							if( oQSFilter != null )
							{								
								xGlobalQSFilters.Add( oQSFilter );
							}
							iQSF = iQSF + 1;
						}
						break;
					case "MIRROR":				
						// The current mirror parses the node, and it is replaced only when a
						// non-null result comes back.
						oMirror = (MirrorObject)xMirror.Deserialize( childNod );
						if( oMirror == null )
							continue;

						xMirror = oMirror;
						break;
					default:
						break;
				}
			}
			return this;
		}
        #endregion
		/// <summary>
		/// Loads a stream for the file through PDMCad.CADMaster and takes over its collections and
		/// mirror by reference. Returns false and leaves this stream unchanged when nothing was
		/// loaded.
		/// </summary>
		public bool Read( string strFileName )
		{
			object oStream = null;
			oStream = PDMCad.CADMaster.LoadCSStream( strFileName );
			if( oStream != null )
			{
				// The loaded object must be a CSStream, or this cast throws InvalidCastException.
				CSStream oCSS =  (CSStream)oStream;
				xCSystems = oCSS.CSystems;
				xGlobalQSFilters = oCSS.GlobalQSFilters;
				xMirror = oCSS.Mirror;
				return true;
			}
		return false;
		}

		/// <summary>
		/// Puts this stream's collections and mirror, shared rather than copied, into a new
		/// CSStream and returns SaveCSStream's result.
		/// </summary>
		public bool Write( string strFileName )
		{
			CSStream oCSS = new CSStream("");
			CADMaster oMaster = PDMCad.CADMaster;
			oCSS.CSystems = xCSystems;			
			oCSS.GlobalQSFilters = xGlobalQSFilters;
			oCSS.Mirror = xMirror;
			return oMaster.SaveCSStream( strFileName, oCSS );
		}

		/// <summary>
		/// Passes strFileName and the property name CSSTREAM, the same text as
		/// CSSTREAM_PROPERTY_NAME, to DelProperty.
		/// </summary>
		public void Remove( string strFileName )
		{
			CADMaster oMaster = PDMCad.CADMaster;
			oMaster.DelProperty( strFileName, "CSSTREAM" );
		}
	}
} // namespace AlleVia.SMAP.Base.Streams
