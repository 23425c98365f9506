/*
 * Shows a document's virtual characteristics in a grid built on BaseVPMGrid. Setting DataSource
 * picks a category container and a part container from the shared storage VCS. InitCharacts then
 * chooses a language, loads both lists and turns each characteristic into a Charact row with Value
 * rows in vpmsSet. Category characteristics are added before part characteristics, so the Charact
 * count taken between the two splits prop IDs into a category range and a part range. Prop IDs are
 * positions in vCharsByName, and GetPropID and GetVChar map between the two. The grid rows come
 * from the part characteristics: there are as many rows as the longest part value list, and
 * shorter lists are padded with the LR_EMPTY_CHAR placeholder.
 */
using AlleVia.Common;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.DB;
using AlleVia.SMAP.Base.Unicad;
using AlleVia.SMAP.Controls;
using static AlleVia.SMAP.Controls.VPMSet;
using AlleVia.SMAP.Document;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.InteropServices;

namespace AlleVia.SMAP.PartFinderLib
{
    [DesignerGenerated]
    [ComVisible(false)]
    public class TrueVPM : BaseVPMGrid
    {
        /// <summary>
        /// Keys characteristics by Name, so a second item with the same name cannot be inserted;
        /// AddCharact removes an existing entry before it reinserts one.
        /// </summary>
        protected class KeyedByNameVCharCollection : System.Collections.ObjectModel.KeyedCollection<string, VirtualCharacteristic>
        {
            protected override string GetKeyForItem(VirtualCharacteristic item) => item.Name;
        }

        /// <summary>
        /// Placeholder text shown for a missing value: the localized "strNone" string wrapped in
        /// angle brackets. Set once in the static constructor.
        /// </summary>
        protected static string LR_EMPTY_CHAR;

        protected bool mIsLangMismatch;

        protected static VirtualCharacteristicsStorage VCS;

        /// <summary>
        /// Number of Charact rows present once the category characteristics are added. Prop IDs
        /// below it are category characteristics and prop IDs at or above it are part
        /// characteristics.
        /// </summary>
        protected int cntCategoryChars;

        protected List<VirtualCharacteristic> mCategoryChars;

        protected List<VirtualCharacteristic> mPartChars;

        protected Language mLang;

        /// <summary>
        /// Length of the longest part value list, cached by ComputeRowCount and returned as the
        /// grid's row count.
        /// </summary>
        protected int mSourceRowCount;

        protected VirtualCharacteristicsStorage.Container mCategoryContainer;

        protected VirtualCharacteristicsStorage.Container mPartContainer;

        protected DBDocument mDocument;

        protected CADVirtualCharacteristics mDefaultVChars;

        protected System.Drawing.Color mCategoryVCharColor = System.Drawing.Color.LightSkyBlue;

        protected System.Drawing.Color mPartVCharColor = System.Drawing.Color.PowderBlue;

        /// <summary>
        /// Insertion order defines the prop IDs: a characteristic's index here is the ID of its
        /// Charact row.
        /// </summary>
        protected KeyedByNameVCharCollection vCharsByName = new KeyedByNameVCharCollection();

        /// <summary>
        /// Running position of the next value within the characteristic being added. AddCharact
        /// resets it to 0.
        /// </summary>
        private int idxValue;

        private IContainer components;

        public System.Drawing.Color CategoryVCharColor
        {
            get
            {
                return mCategoryVCharColor;
            }
            set
            {
                mCategoryVCharColor = value;
            }
        }

        public System.Drawing.Color PartVCharColor
        {
            get
            {
                return mPartVCharColor;
            }
            set
            {
                mPartVCharColor = value;
            }
        }

        public VirtualCharacteristicsStorage.Container CategoryContainer
        {
            get
            {
                return mCategoryContainer;
            }
        }

        public VirtualCharacteristicsStorage.Container PartContainer
        {
            get
            {
                return mPartContainer;
            }
        }

        public int GetCategoryVCharSelectedIndex(int idxVChar)
        {
            return GetVCharSelectedIndex(mCategoryChars[idxVChar]);
        }

        public int GetPartVCharSelectedIndex(int idxVChar)
        {
            return GetVCharSelectedIndex(mPartChars[idxVChar]);
        }

        /// <summary>
        /// Returns -2 when the characteristic has no prop ID, its Charact row is missing or SelVal
        /// is empty. Otherwise it converts NumVal1 of the selected value's row to an int.
        /// </summary>
        protected int GetVCharSelectedIndex(VirtualCharacteristic vChar)
        {
            int propID = GetPropID(vChar);
            if (propID < 0)
            {
                return -2;
            }
            VPMSet.CharactRow charactRow = vpmsSet.Charact.FindByID(propID);
            if (charactRow == null || charactRow.SelVal == string.Empty)
            {
                return -2;
            }
            return System.Convert.ToInt32(vpmsSet.Value.FindByIDCharactStrVal(propID, charactRow.SelVal).NumVal1);
        }

        /// <summary>
        /// True only when a document is set and at least one of the two containers has content.
        /// </summary>
        public bool HasVChar
        {
            get
            {
                if (mDocument != null)
                {
                    if (mCategoryContainer.IsEmpty)
                    {
                        return !mPartContainer.IsEmpty;
                    }
                    return true;
                }
                return false;
            }
        }

        public bool IsLangMismatch
        {
            get
            {
                return mIsLangMismatch;
            }
        }

        public event System.EventHandler AfterDataRefresh;

        [DefaultValue(typeof(StdDocument), null)]
        public DBDocument DataSource
        {
            get
            {
                return mDocument;
            }
            // Clearing the document also drops both containers. Otherwise both containers are
            // looked up with the document's version string.
            set
            {
                mDocument = value;
                if (value == null)
                {
                    mCategoryContainer = null;
                    mPartContainer = null;
                }
                else
                {
                    // The category container is keyed by the GUID of the document's category,
                    // resolved from ID_Cat. The part container below is keyed by the document's
                    // own GUID.
                    mCategoryContainer = VCS.GetContainer(DBCat.GetCatGUID_byID(mDocument.ID_Cat), mDocument.GUIDVer.Version.ToString());
                    mPartContainer = VCS.GetContainer(mDocument.GUIDVer.GUID, mDocument.GUIDVer.Version.ToString());
                }
            }
        }

        [DefaultValue(typeof(CADVirtualCharacteristics), null)]
        public CADVirtualCharacteristics DefaultVChars
        {
            get
            {
                return mDefaultVChars;
            }
            set
            {
                mDefaultVChars = value;
            }
        }

        /// <summary>
        /// Runs once for the type, so every grid instance shares one loaded VCS and one placeholder
        /// string.
        /// </summary>
        static TrueVPM()
        {
            LR_EMPTY_CHAR = $"<{LocalLRS.GetStr("strNone", null, default(Language))}>";
            VCS = new VirtualCharacteristicsStorage();
            VCS.Load();
        }

        public TrueVPM()
        {
            InitializeComponent();
            base.LoadHeaderStrings();
        }

        /// <summary>
        /// Rebuilds the data before the grid, so the grid is laid out from the refreshed data.
        /// </summary>
        public void Rebind()
        {
            RebindData();
            RebindGrid();
        }

        protected override void RefreshData(bool autoSelect)
        {
            base.RefreshData(autoSelect);
            AfterDataRefresh?.Invoke(this, new System.EventArgs());
        }

        /// <summary>
        /// If SetLang finds no usable language, nothing is added and the grid stays empty.
        /// </summary>
        protected override void InitCharacts()
        {
            SetLang();
            if (mLang == default(Language))
            {
                return;
            }
            mCategoryChars = mCategoryContainer.GetVirtualCharsByLang(mLang);
            mPartChars = mPartContainer.GetVirtualCharsByLang(mLang);
            mSourceRowCount = ComputeRowCount();
            InitCategoryCharacts();
            // Taken after the category rows and before the part rows. IsValidProp and GetPropColor
            // depend on this boundary.
            cntCategoryChars = vpmsSet.Charact.Count;
            InitPartCharacts();
            // Applies the default active values only when they share the chosen language. Each
            // value is applied only if a characteristic with that name was loaded and the value
            // exists among its Value rows.
            if (mDefaultVChars != null && !mIsLangMismatch)
            {
                foreach (VirtualCharacteristic characteristic in mDefaultVChars.GetCharacteristics(mLang))
                {
                    if (vCharsByName.Contains(characteristic.Name))
                    {
                        int propID = GetPropID(characteristic);
                        if (vpmsSet.Value.FindByIDCharactStrVal(propID, characteristic.ActiveValue) != null)
                        {
                            SetSelectedValue(propID, characteristic.ActiveValue);
                        }
                    }
                }
            }
        }

        protected override void ClearCharacts()
        {
            mCategoryChars = null;
            mPartChars = null;
            mSourceRowCount = 0;
            vCharsByName.Clear();
            cntCategoryChars = 0;
            base.ClearCharacts();
            // With invalid sources (no document, or ID_Cat not positive) the event is raised here.
            // With valid sources it comes from RefreshData after the data is loaded.
            if (!ValidateSources())
            {
                AfterDataRefresh?.Invoke(this, new System.EventArgs());
            }
        }

        /// <summary>
        /// Reads languages from the category container, or from the part container when the
        /// category container is empty.
        /// </summary>
        protected void SetLang()
        {
            VirtualCharacteristicsStorage.Container container = mCategoryContainer;
            if (container.IsEmpty)
            {
                container = mPartContainer;
            }
            List<Language> list = container.GetLanguages();
            // Both language lists are sorted because BinarySearch needs sorted input.
            list.Sort();
            Language defaultLanguage = container.GetDefaultLanguage();
            bool num = list.BinarySearch(LocalLRS.Lang) >= 0;
            bool flag = list.BinarySearch(defaultLanguage) >= 0;
            mLang = default(Language);
            mIsLangMismatch = false;
            // With defaults present, the first language found both in the container and in the
            // defaults wins: the UI language, then the defaults' own default, then the container's
            // default. If none is shared, mIsLangMismatch is set and the choice falls through to
            // the container alone.
            if (mDefaultVChars != null)
            {
                List<Language> list2 = mDefaultVChars.GetLanguages();
                list2.Sort();
                if (num && list2.BinarySearch(LocalLRS.Lang) >= 0)
                {
                    mLang = LocalLRS.Lang;
                }
                else if (list.BinarySearch(mDefaultVChars.DefaultLanguage) >= 0 && list2.BinarySearch(mDefaultVChars.DefaultLanguage) >= 0)
                {
                    mLang = mDefaultVChars.DefaultLanguage;
                }
                else if (flag && list2.BinarySearch(defaultLanguage) >= 0)
                {
                    mLang = defaultLanguage;
                }
                if (mLang != default(Language))
                {
                    return;
                }
                mIsLangMismatch = true;
            }
            // UI language first, then the container's default if it is listed. If neither applies,
            // mLang stays at its default value and InitCharacts adds nothing.
            if (num)
            {
                mLang = LocalLRS.Lang;
            }
            else if (flag)
            {
                mLang = defaultLanguage;
            }
        }

        protected void InitCategoryCharacts()
        {
            foreach (VirtualCharacteristic mCategoryChar in mCategoryChars)
            {
                CharactRow rowCharact = AddCharact(mCategoryChar);
                if (mCategoryChar.Values.Count > 0)
                {
                    AddCharactValues(rowCharact, mCategoryChar);
                }
                else
                {
                    AddEmptyValue(rowCharact);
                }
            }
        }

        /// <summary>
        /// Part values are added in list order, so their positions line up with grid rows.
        /// </summary>
        protected void InitPartCharacts()
        {
            foreach (VirtualCharacteristic mPartChar in mPartChars)
            {
                CharactRow rowCharact = AddCharact(mPartChar);
                // A list shorter than the row count gets the placeholder as a choice, because
                // GetStrValue shows the placeholder for its missing rows. For example, with lists
                // of 3 and 5 values, the 3-value one shows it in rows 3 and 4.
                if (mPartChar.Values.Count < mSourceRowCount)
                {
                    AddEmptyValue(rowCharact);
                }
                AddCharactValues(rowCharact, mPartChar);
            }
        }

        protected void AddCharactValues(CharactRow rowCharact, VirtualCharacteristic vc)
        {
            foreach (string value in vc.Values)
            {
                AddValue(rowCharact, value);
            }
        }

        /// <summary>
        /// A name already present keeps its old prop ID: its entry and Charact row are removed and
        /// a new one is inserted at the same index. A new name is appended at Count.
        /// </summary>
        protected CharactRow AddCharact(VirtualCharacteristic vc)
        {
            int num = GetPropID(vc);
            if (num >= 0)
            {
                vCharsByName.Remove(vc.Name);
                vpmsSet.Charact.RemoveCharactRow(vpmsSet.Charact.FindByID(num));
            }
            else
            {
                num = vCharsByName.Count;
            }
            // Value positions restart for each characteristic.
            idxValue = 0;
            vCharsByName.Insert(num, vc);
            return vpmsSet.Charact.AddCharactRow(num, vc.Name, "", "", false, true, "", int.MaxValue);
        }

        /// <summary>
        /// An existing row with the same text is reused, but idxValue still advances. With
        /// ["A","B","A"], A is added at 0, B at 1, and the second A is not added but moves the
        /// counter to 3.
        /// </summary>
        protected ValueRow AddValue(CharactRow rowCharact, string value)
        {
            ValueRow valueRow = vpmsSet.Value.FindByIDCharactStrVal(rowCharact.ID, value);
            if (valueRow == null)
            {
                valueRow = vpmsSet.Value.AddValueRow(rowCharact, value, 1.0, idxValue, rowCharact, true);
            }
            idxValue++;
            return valueRow;
        }

        /// <summary>
        /// The placeholder row is added with 0.0 and -1.0 where AddValue passes 1.0 and idxValue,
        /// and it does not advance idxValue.
        /// </summary>
        protected ValueRow AddEmptyValue(CharactRow rowCharact)
        {
            ValueRow valueRow = vpmsSet.Value.FindByIDCharactStrVal(rowCharact.ID, LR_EMPTY_CHAR);
            if (valueRow == null)
            {
                valueRow = vpmsSet.Value.AddValueRow(rowCharact, LR_EMPTY_CHAR, 0.0, -1.0, rowCharact, true);
            }
            return valueRow;
        }

        protected override bool ValidateSources()
        {
            if (mDocument != null)
            {
                return mDocument.ID_Cat > 0;
            }
            return false;
        }

        /// <summary>
        /// Row iRow shows the iRow-th value of the characteristic, or the placeholder when the list
        /// is shorter.
        /// </summary>
        protected override string GetStrValue(int iRow, int propID)
        {
            VirtualCharacteristic vChar = GetVChar(propID);
            if (iRow < vChar.Values.Count)
            {
                return vChar.Values[iRow];
            }
            return LR_EMPTY_CHAR;
        }

        protected override int GetSourceRowCount()
        {
            return mSourceRowCount;
        }

        /// <summary>
        /// Only part characteristics count as valid props.
        /// </summary>
        protected override bool IsValidProp(int propID)
        {
            return propID >= cntCategoryChars;
        }

        protected override System.Drawing.Color GetPropColor(int propID)
        {
            if (IsValidProp(propID))
            {
                return mPartVCharColor;
            }
            return mCategoryVCharColor;
        }

        protected virtual VirtualCharacteristic GetVChar(int propID)
        {
            return vCharsByName[propID];
        }

        /// <summary>
        /// Returns -1 for an unknown name. Otherwise it returns the item's position in the
        /// collection, which is its prop ID.
        /// </summary>
        protected virtual int GetPropID(VirtualCharacteristic vc)
        {
            if (!vCharsByName.Contains(vc.Name))
            {
                return -1;
            }
            return vCharsByName.IndexOf(vCharsByName[vc.Name]);
        }

        /// <summary>
        /// Returns 0 when there are no part characteristics.
        /// </summary>
        protected virtual int ComputeRowCount()
        {
            int num = 0;
            foreach (VirtualCharacteristic mPartChar in mPartChars)
            {
                num = Math.Max(num, mPartChar.Values.Count);
            }
            return num;
        }

        [DebuggerNonUserCode]
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && components != null)
                {
                    components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        [DebuggerStepThrough]
        private void InitializeComponent()
        {
            components = new Container();
        }
    }
}
