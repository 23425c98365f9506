/*
 * Declares the COM dispatch interfaces for a section view, a collection of section views and a
 * selection set, plus the int-backed enums their arguments use. These interfaces contain no logic;
 * the COM server supplies every behavior. Each member carries a DispId, and calls on a
 * runtime-callable wrapper are routed through IDispatch by that number rather than by name or
 * vtable slot. The attributes also fix how values cross the boundary: strings as BSTR, object
 * references as IDispatch or IUnknown, indexes as VARIANT, and arrays as SAFEARRAYs. Both
 * collections expose Count, a default Item and a hidden enumerator, so foreach works over them.
 */
namespace SolidEdge.Framework.Interop
{
    #region SectionView
    /// <summary>
    /// Dispatch-only interface for one section view. Its Guid is the identity checked when a COM
    /// object is cast to this interface, so a cast fails with InvalidCastException if the object
    /// does not answer to it. Because it is InterfaceIsIDispatch, the server resolves each member
    /// below by its DispId. Renaming a C# member keeps calls working as long as the DispId stays
    /// the same, while changing a DispId reaches a different server member.
    /// </summary>
    [System.Runtime.InteropServices.Guid("BAD9AA0F-6C17-4B46-8EBA-96F9E7D8AEB2")]
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    [System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
    public interface SectionView
    {

        /// <summary>
        /// Read-write string property. Both accessors repeat DispId 22, and that shared id is what
        /// binds the getter and the setter to the same dispatch property.
        /// </summary>
        [System.Runtime.InteropServices.DispId(22)]
        string Caption
        {
            // The getter's result comes back as a BSTR and is converted to a managed string.
            [System.Runtime.InteropServices.DispId(22)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
            // The setter's value is marked In and sent as a BSTR, so the server receives a copy of
            // the text and nothing is written back. A null string goes across as a null BSTR.
            [System.Runtime.InteropServices.DispId(22)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [param: System.Runtime.InteropServices.In()]
            [param: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            set;
        }

        /// <summary>
        /// Takes one In flag and returns nothing. Its id 23 sits between Caption's 22 and Delete's
        /// 24; all three are looked up by those numbers, not by their names.
        /// </summary>
        [System.Runtime.InteropServices.DispId(23)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Show(
                    [System.Runtime.InteropServices.In()]
            bool bShowSectionView);

        /// <summary>
        /// Takes no arguments and returns no result or status value through this interface.
        /// </summary>
        [System.Runtime.InteropServices.DispId(24)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Delete();

        /// <summary>
        /// The ids jump from 24 to 152 here. Dispatch ids do not need to be consecutive, only
        /// distinct between members; a property's get and set are the one exception, since they
        /// share an id.
        /// </summary>
        [System.Runtime.InteropServices.DispId(152)]
        string Name
        {
            [System.Runtime.InteropServices.DispId(152)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
            [System.Runtime.InteropServices.DispId(152)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [param: System.Runtime.InteropServices.In()]
            [param: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            set;
        }

        /// <summary>
        /// Another read-write BSTR property. Which strings it accepts is decided by the server,
        /// because the interface puts no limit on them.
        /// </summary>
        [System.Runtime.InteropServices.DispId(153)]
        string Style
        {
            [System.Runtime.InteropServices.DispId(153)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
            [System.Runtime.InteropServices.DispId(153)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [param: System.Runtime.InteropServices.In()]
            [param: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            set;
        }

        /// <summary>
        /// The two cutting-plane colours are plain 32-bit ints with no marshalling attribute. The
        /// interface defines no encoding or range for them, so whatever channel packing the value
        /// uses is the server's convention.
        /// </summary>
        [System.Runtime.InteropServices.DispId(154)]
        int CuttingPlaneColor
        {
            [System.Runtime.InteropServices.DispId(154)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [System.Runtime.InteropServices.DispId(154)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [param: System.Runtime.InteropServices.In()]
            set;
        }

        /// <summary>
        /// Declared the same way as CuttingPlaneColor but with its own id 155. Setting one property
        /// does not touch the other.
        /// </summary>
        [System.Runtime.InteropServices.DispId(155)]
        int CuttingPlaneEdgeColor
        {
            [System.Runtime.InteropServices.DispId(155)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [System.Runtime.InteropServices.DispId(155)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [param: System.Runtime.InteropServices.In()]
            set;
        }

        /// <summary>
        /// A double passed by value in both directions. No range is checked on this side, so any
        /// limit on the value is enforced, if at all, by the server.
        /// </summary>
        [System.Runtime.InteropServices.DispId(156)]
        double Opacity
        {
            [System.Runtime.InteropServices.DispId(156)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [System.Runtime.InteropServices.DispId(156)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [param: System.Runtime.InteropServices.In()]
            set;
        }

        /// <summary>
        /// Also a double passed by value, with the same absence of range checks as Opacity.
        /// </summary>
        [System.Runtime.InteropServices.DispId(157)]
        double ThroughAllExtent
        {
            [System.Runtime.InteropServices.DispId(157)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [System.Runtime.InteropServices.DispId(157)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [param: System.Runtime.InteropServices.In()]
            set;
        }

        /// <summary>
        /// Typed int, while EditByPlaneEx takes its hardware flag as bool. Code that sets this
        /// property passes an integer, not a C# bool.
        /// </summary>
        [System.Runtime.InteropServices.DispId(158)]
        int CutHardware
        {
            [System.Runtime.InteropServices.DispId(158)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [System.Runtime.InteropServices.DispId(158)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [param: System.Runtime.InteropServices.In()]
            set;
        }

        /// <summary>
        /// Uses PMISectionDisplayModeConstants, an enum declared outside these interfaces. The
        /// allowed values are that enum's members.
        /// </summary>
        [System.Runtime.InteropServices.DispId(159)]
        PMISectionDisplayModeConstants SectionDisplayMode
        {
            [System.Runtime.InteropServices.DispId(159)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [System.Runtime.InteropServices.DispId(159)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [param: System.Runtime.InteropServices.In()]
            set;
        }

        /// <summary>
        /// Typed int, unlike the bool parameter of Show. Callers pass an integer here.
        /// </summary>
        [System.Runtime.InteropServices.DispId(160)]
        int ShowCuttingPlane
        {
            [System.Runtime.InteropServices.DispId(160)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [System.Runtime.InteropServices.DispId(160)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [param: System.Runtime.InteropServices.In()]
            set;
        }

        /// <summary>
        /// The model view is marshalled as IUnknown, so any COM object, or a managed object exposed
        /// through a COM-callable wrapper, can be passed. Whether it is an acceptable model view is
        /// checked by the server. A null argument is sent as a null pointer.
        /// </summary>
        [System.Runtime.InteropServices.DispId(161)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void AddToModelView(
                    [System.Runtime.InteropServices.In()]
            [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IUnknown)]
            object ModelView);

        /// <summary>
        /// Mirrors AddToModelView under id 162, with the same IUnknown marshalling of its argument.
        /// </summary>
        [System.Runtime.InteropServices.DispId(162)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void RemoveFromModelView(
                    [System.Runtime.InteropServices.In()]
            [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IUnknown)]
            object ModelView);

        /// <summary>
        /// Describes planes with a count, a SAFEARRAY whose elements must be IDispatch objects, a
        /// SAFEARRAY of 32-bit ints, an extent type, and an int flag. The arrays are ref
        /// parameters, so callers pass variables typed exactly System.Array. For example,
        /// System.Array planes = new object[] { p1, p2 }; and System.Array dirs = new int[] { 1, 2
        /// }; go with nNumPlanes = 2. The count is a separate argument, and nothing in this
        /// interface compares it with the array lengths.
        /// </summary>
        [System.Runtime.InteropServices.DispId(163)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void EditByPlane(
                    [System.Runtime.InteropServices.In()]
            int nNumPlanes,
                    [System.Runtime.InteropServices.In()]
            [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH)]
            ref System.Array pPlanes,
                    [System.Runtime.InteropServices.In()]
            [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_I4)]
            ref System.Array PlaneCutDirections,
                    [System.Runtime.InteropServices.In()]
            SectionViewPlaneExtentTypeConstant eExtentType,
                    [System.Runtime.InteropServices.In()]
            int bCutHardwareParts);

        /// <summary>
        /// Takes a SectionViewPlaneExtentTypeConstant, whose only named values are 1 (Bounded) and
        /// 2 (UnBounded). A cast such as (SectionViewPlaneExtentTypeConstant)0 still compiles and
        /// is sent as 0.
        /// </summary>
        [System.Runtime.InteropServices.DispId(164)]
        SectionViewPlaneExtentTypeConstant PlaneExtentType
        {
            [System.Runtime.InteropServices.DispId(164)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [System.Runtime.InteropServices.DispId(164)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [param: System.Runtime.InteropServices.In()]
            set;
        }

        /// <summary>
        /// Read-only. The result arrives through an IDispatch pointer typed only as object, so
        /// callers cast it to the interface they expect before use.
        /// </summary>
        [System.Runtime.InteropServices.DispId(65529)]
        object AttributeSets
        {
            [System.Runtime.InteropServices.DispId(65529)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
            get;
        }

        /// <summary>
        /// IndexerName makes this indexer appear as IsAttributeSetPresent to other languages and to
        /// reflection, while C# code writes view["name"]. It is get-only, takes the name as a BSTR
        /// and returns a bool. It therefore answers a yes/no question about a name rather than
        /// handing back the set itself.
        /// </summary>
        [System.Runtime.InteropServices.DispId(65532)]
        [System.Runtime.CompilerServices.IndexerName("IsAttributeSetPresent")]
        bool this[[System.Runtime.InteropServices.In()]
        [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            string Name]
        {
            // The getter alone carries the dispatch id, because there is no setter to pair it
            // with.
            [System.Runtime.InteropServices.DispId(65532)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        /// <summary>
        /// Takes the same first three inputs as EditByPlane, then adds a SAFEARRAY of VT_RECORD
        /// elements described by SectionViewPlaneType. It also changes the last argument from int
        /// to bool. Code moving from EditByPlane to this method must add the extra array and pass
        /// true or false instead of an integer.
        /// </summary>
        [System.Runtime.InteropServices.DispId(165)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void EditByPlaneEx(
                    [System.Runtime.InteropServices.In()]
            int nNumPlanes,
                    [System.Runtime.InteropServices.In()]
            [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH)]
            ref System.Array pPlanes,
                    [System.Runtime.InteropServices.In()]
            [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_I4)]
            ref System.Array PlaneCutDirections,
                    [System.Runtime.InteropServices.In()]
            [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_RECORD, SafeArrayUserDefinedSubType = typeof(SectionViewPlaneType))]
            ref System.Array SectionViewPlaneTypes,
                    [System.Runtime.InteropServices.In()]
            SectionViewPlaneExtentTypeConstant eExtentType,
                    [System.Runtime.InteropServices.In()]
            bool bCutHardwareParts);
    }
    #endregion

    #region SectionViews
    /// <summary>
    /// Dispatch-only collection of section views. DefaultMember("Item") names Item as the default
    /// member for late-bound callers. Inheriting IEnumerable lets C# foreach over the collection,
    /// with GetEnumerator redeclared below so that it maps to the collection's dispatch enumerator.
    /// </summary>
    [System.Runtime.InteropServices.Guid("138A7BCF-8256-41AD-99B7-466370FFC7CE")]
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    [System.Reflection.DefaultMember("Item")]
    public interface SectionViews : System.Collections.IEnumerable
    {

        /// <summary>
        /// Read-only int. A foreach loop over the collection avoids depending on which base index
        /// Item expects.
        /// </summary>
        [System.Runtime.InteropServices.DispId(5)]
        int Count
        {
            [System.Runtime.InteropServices.DispId(5)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        /// <summary>
        /// DispId 0 is the dispatch default-value member and matches the DefaultMember attribute
        /// above. The index is marshalled as a VARIANT (UnmanagedType.Struct on object), so an int
        /// or a string converts without overloads. Which kinds of index the server accepts is
        /// decided on its side. The result is typed object and needs a cast.
        /// </summary>
        [System.Runtime.InteropServices.DispId(0)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object Item(
                    [System.Runtime.InteropServices.In()]
            [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
            object Index);

        /// <summary>
        /// DispId -4 is the standard new-enumerator id, and the restricted and hidden flags keep it
        /// out of type-library browsing. The custom marshaler wraps the server's enumerator in a
        /// System.Collections.IEnumerator, which is what foreach consumes. Each item it yields is
        /// typed object.
        /// </summary>
        [System.Runtime.InteropServices.DispId(-4)]
        [System.Runtime.InteropServices.TypeLibFunc(System.Runtime.InteropServices.TypeLibFuncFlags.FRestricted | System.Runtime.InteropServices.TypeLibFuncFlags.FHidden)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        System.Collections.IEnumerator GetEnumerator();

        /// <summary>
        /// Both Application and Parent are returned as object through IDispatch, unlike
        /// SelectSet.Application, which is typed. Callers cast them before use.
        /// </summary>
        [System.Runtime.InteropServices.DispId(3)]
        object Application
        {
            [System.Runtime.InteropServices.DispId(3)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
            get;
        }

        /// <summary>
        /// Read-only. Which object it returns is decided by the server.
        /// </summary>
        [System.Runtime.InteropServices.DispId(4)]
        object Parent
        {
            [System.Runtime.InteropServices.DispId(4)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
            get;
        }

        /// <summary>
        /// Takes a profile count, a SAFEARRAY of VT_UNKNOWN elements, a BSTR caption, a double
        /// extent, two side enums and an int flag, and returns an object through IDispatch. Profile
        /// elements only need to be COM objects, whereas AddByPlane's plane elements must support
        /// IDispatch. For example, passing igThroughAllExtent with igLeftProfileSide sends the
        /// integers 6 and 1.
        /// </summary>
        [System.Runtime.InteropServices.DispId(21)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object Add(
        [System.Runtime.InteropServices.In()]
                    int nNumProfiles,
                    [System.Runtime.InteropServices.In()]
            [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_UNKNOWN)]
            ref System.Array pProfiles,
                    [System.Runtime.InteropServices.In()]
            [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            string szCaption,
                    [System.Runtime.InteropServices.In()]
            double dExtent,
                    [System.Runtime.InteropServices.In()]
            SectionViewExtentSide eExtentSide,
                    [System.Runtime.InteropServices.In()]
            SectionViewProfileSide eProfileSide,
                    [System.Runtime.InteropServices.In()]
            int bCutHardwareParts);

        /// <summary>
        /// Takes the same plane inputs as SectionView.EditByPlane, in the same order, with the
        /// caption inserted before the int hardware flag. Unlike Add, it has no extent distance and
        /// no side arguments, only the extent type.
        /// </summary>
        [System.Runtime.InteropServices.DispId(22)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object AddByPlane(
        [System.Runtime.InteropServices.In()]
                    int nNumPlanes,
                    [System.Runtime.InteropServices.In()]
            [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH)]
            ref System.Array pPlanes,
                    [System.Runtime.InteropServices.In()]
            [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_I4)]
            ref System.Array PlaneCutDirections,
                    [System.Runtime.InteropServices.In()]
            SectionViewPlaneExtentTypeConstant eExtentType,
                    [System.Runtime.InteropServices.In()]
            [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            string szCaption,
                    [System.Runtime.InteropServices.In()]
            int bCutHardwareParts);

        /// <summary>
        /// The collection-level counterpart of EditByPlaneEx. It adds the VT_RECORD array of
        /// SectionViewPlaneType and takes the hardware flag as bool. Every array is a ref
        /// System.Array variable, and the count travels separately from the arrays. For example,
        /// two planes means nNumPlanes = 2 alongside arrays of two plane objects, two ints and two
        /// SectionViewPlaneType values.
        /// </summary>
        [System.Runtime.InteropServices.DispId(23)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object AddByPlaneEx(
        [System.Runtime.InteropServices.In()]
                    int nNumPlanes,
                    [System.Runtime.InteropServices.In()]
            [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH)]
            ref System.Array pPlanes,
                    [System.Runtime.InteropServices.In()]
            [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_I4)]
            ref System.Array PlaneCutDirections,
                    [System.Runtime.InteropServices.In()]
            [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_RECORD, SafeArrayUserDefinedSubType = typeof(SectionViewPlaneType))]
            ref System.Array SectionViewPlaneTypes,
                    [System.Runtime.InteropServices.In()]
            SectionViewPlaneExtentTypeConstant eExtentType,
                    [System.Runtime.InteropServices.In()]
            [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            string szCaption,
                    [System.Runtime.InteropServices.In()]
            bool bCutHardwareParts);
    }
    #endregion

    #region SelectSet
    /// <summary>
    /// Dispatch-only collection that, besides reading, has members to add and remove entries. Like
    /// SectionViews, it is enumerable and has Item as its default member. Its ids differ from those
    /// of SectionViews, though: Count is 3 here and 5 there. A member copied between the two
    /// interfaces must take the target interface's id.
    /// </summary>
    [System.Runtime.InteropServices.Guid("F9293970-4812-11CE-9647-0800367E0502")]
    [System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    [System.Reflection.DefaultMember("Item")]
    public interface SelectSet : System.Collections.IEnumerable
    {

        /// <summary>
        /// Marshalled as UnmanagedType.Interface into the Application type, so the wrapper comes
        /// back already typed and needs no cast, unlike Parent.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1)]
        Application Application
        {
            [System.Runtime.InteropServices.DispId(1)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            get;
        }

        [System.Runtime.InteropServices.DispId(2)]
        object Parent
        {
            [System.Runtime.InteropServices.DispId(2)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
            get;
        }

        /// <summary>
        /// Read-only count with id 3. The value is read from the server on each access.
        /// </summary>
        [System.Runtime.InteropServices.DispId(3)]
        int Count
        {
            [System.Runtime.InteropServices.DispId(3)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        /// <summary>
        /// The argument is marshalled as IDispatch, so a managed object passed here must be
        /// exposable through IDispatch. A null argument is sent as a null pointer.
        /// </summary>
        [System.Runtime.InteropServices.DispId(4)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Add(
                    [System.Runtime.InteropServices.In()]
            [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
            object Dispatch);

        /// <summary>
        /// Takes a VARIANT index in the same form as Item, so an int or a string converts the same
        /// way for both members.
        /// </summary>
        [System.Runtime.InteropServices.DispId(5)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Remove(
                    [System.Runtime.InteropServices.In()]
            [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
                    object Index);

        /// <summary>
        /// Takes no arguments. It differs from Remove in that no index is sent.
        /// </summary>
        [System.Runtime.InteropServices.DispId(6)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void RemoveAll();

        /// <summary>
        /// DispId 0 and DefaultMember("Item") make this the collection's default member. The index
        /// goes across as a VARIANT, and the item comes back as object through IDispatch.
        /// </summary>
        [System.Runtime.InteropServices.DispId(0)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object Item(
                    [System.Runtime.InteropServices.In()]
            [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
            object Index);

        /// <summary>
        /// The same new-enumerator mapping as in SectionViews, so foreach yields each entry as
        /// object.
        /// </summary>
        [System.Runtime.InteropServices.DispId(-4)]
        [System.Runtime.InteropServices.TypeLibFunc(System.Runtime.InteropServices.TypeLibFuncFlags.FRestricted | System.Runtime.InteropServices.TypeLibFuncFlags.FHidden)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        System.Collections.IEnumerator GetEnumerator();

        /// <summary>
        /// Copy, Cut, Delete and AddAll take no arguments and return nothing. What they act on is
        /// whatever the server holds for this object.
        /// </summary>
        [System.Runtime.InteropServices.DispId(7)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Copy();

        [System.Runtime.InteropServices.DispId(8)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Cut();

        [System.Runtime.InteropServices.DispId(9)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Delete();

        [System.Runtime.InteropServices.DispId(10)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void AddAll();

        /// <summary>
        /// Returns ObjectType, an enum declared outside these interfaces.
        /// </summary>
        [System.Runtime.InteropServices.DispId(11)]
        ObjectType Type
        {
            [System.Runtime.InteropServices.DispId(11)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        /// <summary>
        /// CopyProfile and CutProfile, ids 12 and 13, also take no arguments. Like Copy and Cut,
        /// they report no result through this interface.
        /// </summary>
        [System.Runtime.InteropServices.DispId(12)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void CopyProfile();

        [System.Runtime.InteropServices.DispId(13)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void CutProfile();

        /// <summary>
        /// SuspendDisplay, ResumeDisplay and RefreshDisplay use ids 14 to 16 and take no arguments.
        /// Nothing in this interface links them, so calling one does not invoke the others.
        /// </summary>
        [System.Runtime.InteropServices.DispId(14)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SuspendDisplay();

        [System.Runtime.InteropServices.DispId(15)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void ResumeDisplay();

        [System.Runtime.InteropServices.DispId(16)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void RefreshDisplay();
    }
    #endregion

    #region Enums
    /// <summary>
    /// Every value is explicit and starts at 1. Reordering the members does not change what is
    /// sent, and 0, the default of an unset field, names no member. igOutsideProfileSide, for
    /// example, sends 4.
    /// </summary>
    public enum SectionViewProfileSide : int
    {
        igLeftProfileSide = 1,
        igRightProfileSide = 2,
        igInsideProfileSide = 3,
        igOutsideProfileSide = 4,
    }

    /// <summary>
    /// Six explicit values from 1 to 6, passed as Add's eExtentSide. igFiniteSymmetricExtent sends
    /// 3, and a field left at its default sends 0, which names no member.
    /// </summary>
    public enum SectionViewExtentSide : int
    {
        igLeftExtent = 1,
        igRightExtent = 2,
        igFiniteSymmetricExtent = 3,
        igInfiniteLeftExtent = 4,
        igInfiniteRightExtent = 5,
        igThroughAllExtent = 6,
    }

    /// <summary>
    /// Element type of the SectionViewPlaneTypes arrays given to EditByPlaneEx and AddByPlaneEx. It
    /// has two values, 1 and 2.
    /// </summary>
    public enum SectionViewPlaneType : int
    {
        igDynamic = 1,
        igAssociative = 2,
    }

    /// <summary>
    /// Used by PlaneExtentType, EditByPlane, EditByPlaneEx, AddByPlane and AddByPlaneEx. Its two
    /// values are 1 and 2, and casting any other integer to this type is not rejected on the
    /// managed side.
    /// </summary>
    public enum SectionViewPlaneExtentTypeConstant : int
    {
        SectionViewPlaneExtentTypeConstant_Bounded = 1,
        SectionViewPlaneExtentTypeConstant_UnBounded = 2,
    }
    #endregion
}
