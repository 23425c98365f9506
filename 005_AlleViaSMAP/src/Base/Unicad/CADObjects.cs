/*
 * Keeps a host part's models and features in hashtables keyed by their host COM object. Each
 * CADPartModel adds itself to its document's Models while it is constructed, and it gets an empty
 * Features collection. Each CADPartFeature adds itself to its parent model's Features. A model
 * therefore has to be built before its features, and a parent of the wrong type makes the
 * constructor's cast throw.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using AlleVia.SMAP.Base.Unicad;
using AlleVia.SMAP.Base;
using VBCom = Microsoft.VisualBasic;
using HostCom = System.Runtime.InteropServices;
using AlleVia.Common;

namespace AlleVia.SMAP.Base.Unicad
{
	/// <summary>
	/// Hashtable-backed collection of part objects. ItemsType records the intended kind of item,
	/// but Add does not compare against it.
	/// </summary>
	public class CADPartObjects : DictionaryBase
	{

		#region variables
		protected   AlleVia.SMAP.Base.Unicad.CADObjectBase xParent;
		protected   AlleVia.SMAP.Base.Unicad.UNICAD_OBJECT_TYPE xItemsType;
		#endregion


		#region properties

		/// <summary>
		/// Sets and Gets the type of the object in the collection.
		/// </summary>
		public   AlleVia.SMAP.Base.Unicad.UNICAD_OBJECT_TYPE ItemsType
		{
			set {xItemsType = value;}
			get {return xItemsType;}
		}

		public AlleVia.SMAP.Base.Unicad.CADObjectBase Parent
		{
			get {return xParent;}
		}
		#endregion


		#region constructors

		internal CADPartObjects( AlleVia.SMAP.Base.Unicad.CADObjectBase oParent, AlleVia.SMAP.Base.Unicad.UNICAD_OBJECT_TYPE ItemsType)
		{
			xParent = oParent;
			xItemsType = ItemsType;		
		}

		#endregion


		#region methods

		/// <summary>
		/// Returns null when the host object is not a key, as the Hashtable indexer does.
		/// </summary>
		public AlleVia.SMAP.Base.Unicad.CADPartObjectBase InnerHashTableItemByObject(object oCADObject)
		{
			return (AlleVia.SMAP.Base.Unicad.CADPartObjectBase)InnerHashtable[oCADObject];  
		}

        /// <summary>
        /// Removes an object from the collection.
        /// </summary>
        /// <param name="oCadCOMObject">The object to remove from the collection.</param>
        public void Remove(object oCadCOMObject)
        {
            // Hashtable.Remove ignores a missing key. Any exception, such as the one for a null
            // key, is swallowed, so Remove never fails the caller.
            try
            {
                InnerHashtable.Remove(oCadCOMObject);
            }
            catch (Exception)
            { }
        }

		/// <summary>
		/// Checks if the collection contains the referenced key.
		/// </summary>
		/// <param name="oCOMKey">The key to check if it exists in the collection.</param>
		/// <returns>A Boolean.</returns>
		public bool ContainsKey(object oCOMKey)
		{
			return InnerHashtable.ContainsKey(oCOMKey);
		}

		/// <summary>
		/// Items are keyed by their CADObject, so adding a second wrapper for the same host object
		/// throws from Hashtable.Add.
		/// </summary>
		public void Add(CADPartObjectBase oPartObject)
		{
            InnerHashtable.Add(oPartObject.CADObject, oPartObject);
		}
		#endregion
	}

	public class CADPartModel : AlleVia.SMAP.Base.Unicad.CADPartObjectBase
	{
		#region variables
			protected   AlleVia.SMAP.Base.Unicad.CADPartObjects xFeatures;
		#endregion

		#region properties
			public   AlleVia.SMAP.Base.Unicad.CADPartObjects Features
		{
			set {xFeatures = value;}
			get {return xFeatures;}
		}
		#endregion

		#region constructors
        		/// <summary>
        		/// Features is created before the model is added to the document's Models, so a
        		/// listed model has a Features collection. oParent must be a CADPartDocument or the
        		/// cast throws.
        		/// </summary>
        		internal CADPartModel( AlleVia.SMAP.Base.Unicad.CADDocumentBase  oParent, object oModelCOMObject) : base (oParent,  oModelCOMObject)
		{
            xType = Unicad.UNICAD_OBJECT_TYPE.MODEL;
			xoTopLevelDoc =  (Unicad.CADPartDocument)oParent;
			xParent = oParent;
			xFeatures = new Unicad.CADPartObjects(this, UNICAD_OBJECT_TYPE.FEATURE);
			((CADPartDocument)xoTopLevelDoc).Models.Add(this);
		}
		#endregion
	}

	public class CADPartFeature : AlleVia.SMAP.Base.Unicad.CADPartObjectBase
	{
		#region variables
			protected   AlleVia.SMAP.Base.Unicad.UNICAD_FEATURE_TYPE xFeatureType;
		#endregion

		#region properties
			public   AlleVia.SMAP.Base.Unicad.UNICAD_FEATURE_TYPE FeatureType
			{
				set {xFeatureType = value;}
				get {return xFeatureType;}
			}
		#endregion

		#region constructors
        /// <summary>
        /// The parent must be a CADPartModel whose Features is set. The new feature takes its
        /// top-level document from that parent.
        /// </summary>
        internal CADPartFeature(AlleVia.SMAP.Base.Unicad.CADPartObjectBase oParent, object oFeatureCOMObject)
        : base(oParent, oFeatureCOMObject)
		{
            xType = Unicad.UNICAD_OBJECT_TYPE.FEATURE;
			xoTopLevelDoc = oParent.TopLevelDocument;
			xParent = oParent;
			((CADPartModel)xParent).Features.Add(this);
		}
		#endregion
	}
} // namespace AlleVia.SMAP.Base.Unicad
