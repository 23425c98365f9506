/*
 * Declares managed views of COM dispatch interfaces: a window object, a collection of view styles
 * and a collection of windows served by an external automation server, plus two plain enums. Every
 * interface is ComImport and IDispatch-only, so each call goes through IDispatch::Invoke using the
 * member's DispId rather than its position, and the DispIds and GUIDs must match the server's type
 * library exactly. Both collections can be walked with foreach because their hidden DispId -4
 * member is marshalled from IEnumVARIANT into an IEnumerator.
 */
namespace SolidEdge.Framework.Interop
{
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    /// Casting a COM object to this interface performs a QueryInterface for the GUID below, so a
    /// wrong GUID makes the cast throw InvalidCastException even if the object supports every
    /// member by name.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    [System.Runtime.InteropServices.GuidAttribute("E68F7241-C6A7-11CE-A434-0800367E0502")]
    public interface Window
    {
        
        [System.Runtime.InteropServices.DispIdAttribute(16385)]
        void Activate();
        
        [System.Runtime.InteropServices.DispIdAttribute(16386)]
        void ActivateNext();
        
        [System.Runtime.InteropServices.DispIdAttribute(16387)]
        void ActivatePrevious();
        
        /// <summary>
        /// Marshalled as an interface pointer, so the result is already typed and needs no cast,
        /// unlike Parent below, which arrives as a raw IDispatch object.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(16388)]
        SolidEdge.Framework.Interop.Application Application { [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] get; }
        
        /// <summary>
        /// Both directions cross as BSTR; a null managed string is sent as a null BSTR, and how the
        /// server treats that is up to the server.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(16389)]
        string Caption { [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] get; [param: System.Runtime.InteropServices.InAttribute(), System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] set; }
        
        /// <summary>
        /// All three arguments are optional VARIANTs; a C# caller may omit them, and each omitted
        /// one is sent as a missing VARIANT so the server applies its own default.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(16390)]
        void Close([System.Runtime.InteropServices.InAttribute(), System.Runtime.InteropServices.OptionalAttribute(), System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Struct)] object SaveChanges, [System.Runtime.InteropServices.InAttribute(), System.Runtime.InteropServices.OptionalAttribute(), System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Struct)] object Filename, [System.Runtime.InteropServices.InAttribute(), System.Runtime.InteropServices.OptionalAttribute(), System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Struct)] object RouteWorkbook);
        
        [System.Runtime.InteropServices.DispIdAttribute(16411)]
        string Environment { [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] get; [param: System.Runtime.InteropServices.InAttribute(), System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] set; }
        
        [System.Runtime.InteropServices.DispIdAttribute(16391)]
        int Height { get; set; }
        
        /// <summary>
        /// Declared as a 32-bit int, so the value is exactly what the server returns through Invoke
        /// with no handle conversion on the managed side.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(16392)]
        int hWnd { get; }
        
        [System.Runtime.InteropServices.DispIdAttribute(16393)]
        int Index { get; }
        
        [System.Runtime.InteropServices.DispIdAttribute(16394)]
        int Left { get; set; }
        
        /// <summary>
        /// Typed as object because the parent's interface is not fixed here; callers cast it or use
        /// dynamic late binding.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(16397)]
        object Parent { [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.IDispatch)] get; }
        
        [System.Runtime.InteropServices.DispIdAttribute(16398)]
        void PrintOut();
        
        [System.Runtime.InteropServices.DispIdAttribute(16400)]
        SolidEdge.Framework.Interop.SelectSet SelectSet { [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] get; }
        
        [System.Runtime.InteropServices.DispIdAttribute(16401)]
        int Top { get; set; }
        
        [System.Runtime.InteropServices.DispIdAttribute(16402)]
        string Type { [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] get; }
        
        [System.Runtime.InteropServices.DispIdAttribute(16405)]
        bool Visible { get; set; }
        
        [System.Runtime.InteropServices.DispIdAttribute(16406)]
        int Width { get; set; }
        
        [System.Runtime.InteropServices.DispIdAttribute(16407)]
        int WindowNumber { get; }
        
        [System.Runtime.InteropServices.DispIdAttribute(16408)]
        int WindowState { get; set; }
        
        [System.Runtime.InteropServices.DispIdAttribute(16412)]
        int Icon { get; }
        
        /// <summary>
        /// The members need not be in DispId order, and low DispIds can sit between high ones,
        /// because dispatch binding looks only at the number on each member.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        void Paste();
        
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        int UsableHeight { get; }
        
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        int UsableWidth { get; }
        
        [System.Runtime.InteropServices.DispIdAttribute(4)]
        SolidEdge.Framework.Interop.View View { [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] get; }
        
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        int DrawHwnd { get; }
        
        /// <summary>
        /// Returned as a bare IDispatch object with no declared interface, so callers must cast it
        /// themselves or reach it through dynamic calls.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(65529)]
        object AttributeSets { [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.IDispatch)] get; }
        
        /// <summary>
        /// C# exposes this as an indexer, window["name"], while IndexerName keeps
        /// IsAttributeSetPresent as the member name that other .NET languages and reflection see;
        /// the name argument is sent as a BSTR.
        /// </summary>
        [System.Runtime.CompilerServices.IndexerNameAttribute("IsAttributeSetPresent")]
        [System.Runtime.InteropServices.DispIdAttribute(65532)]
        bool this[[System.Runtime.InteropServices.InAttribute(), System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string Name] { get; }
        
        [System.Runtime.InteropServices.DispIdAttribute(16413)]
        bool Floating { get; }
        
        [System.Runtime.InteropServices.DispIdAttribute(16414)]
        void FloatWindow();
        
        [System.Runtime.InteropServices.DispIdAttribute(16415)]
        void DockWindow();
    }

	/// <summary>
	/// Not a COM type: values come implicitly from zero in declaration order, so OneStepRelease is
	/// 0 and QuickRelease is 1, and reordering or inserting members changes any value stored or
	/// passed as an int.
	/// </summary>
	public enum WorkflowType
	{
		OneStepRelease,
		QuickRelease
	}

	/// <summary>
	/// Implicit numbering gives Initiate 0, Delegate 1, Accept 2 and Reject 3; add new members at
	/// the end to keep existing numbers stable.
	/// </summary>
	public enum WorkflowAction
	{
		Initiate,
		Delegate,
		Accept,
		Reject
	}

    /// <summary>
    /// DefaultMember marks Item as the default member, matching its DispId 0, so languages that
    /// honour default members can index the collection directly; C# callers still call Item
    /// explicitly.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
    [System.Reflection.DefaultMemberAttribute("Item")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    [System.Runtime.InteropServices.GuidAttribute("CEED3415-D723-11CE-8173-08003601E504")]
    public interface ViewStyles : System.Collections.IEnumerable
    {
        
        /// <summary>
        /// The index crosses as a VARIANT, so any boxed value can be passed, and which index types
        /// are accepted is decided entirely by the server.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(0)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
        SolidEdge.Framework.Interop.ViewStyle Item([System.Runtime.InteropServices.InAttribute(), System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Struct)] object Index);
        
        /// <summary>
        /// DispId -4 is the standard enumerator slot; the server hands back IEnumVARIANT, the
        /// custom marshaler wraps it as IEnumerator, and the new modifier makes this member replace
        /// IEnumerable.GetEnumerator so foreach binds to it.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(-4)]
        [System.Runtime.InteropServices.TypeLibFuncAttribute(System.Runtime.InteropServices.TypeLibFuncFlags.FRestricted | System.Runtime.InteropServices.TypeLibFuncFlags.FHidden)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        new System.Collections.IEnumerator GetEnumerator();
        
        [System.Runtime.InteropServices.DispIdAttribute(10)]
        object Application { [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.IDispatch)] get; }
        
        /// <summary>
        /// Read through Invoke on every access, so the value reflects the collection as the server
        /// holds it at that moment, including after Add or Remove.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        int Count { get; }
        
        [System.Runtime.InteropServices.DispIdAttribute(4)]
        object Parent { [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.IDispatch)] get; }
        
        /// <summary>
        /// Both strings cross as BSTRs, and the new style comes back already typed as ViewStyle.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(6)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
        SolidEdge.Framework.Interop.ViewStyle Add([System.Runtime.InteropServices.InAttribute(), System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string Name, [System.Runtime.InteropServices.InAttribute(), System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string Parent);
        
        [System.Runtime.InteropServices.DispIdAttribute(7)]
        void Remove([System.Runtime.InteropServices.InAttribute(), System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string Name);
        
        /// <summary>
        /// Unlike Item and Add, the result is an untyped IDispatch object that must be cast to
        /// ViewStyle or used through late binding.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(8)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object GetStyleByID([System.Runtime.InteropServices.InAttribute()] int StyleID);
        
        /// <summary>
        /// The file name and style name are passed to the server as BSTRs; a failure reported by
        /// the server surfaces as a COMException from Invoke.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(9)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
        SolidEdge.Framework.Interop.ViewStyle AddFromFile([System.Runtime.InteropServices.InAttribute(), System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string Filename, [System.Runtime.InteropServices.InAttribute(), System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string StyleName);
    }
    
    /// <summary>
    /// Same collection pattern as ViewStyles, but DefaultMember is listed before InterfaceType
    /// here; attribute order has no effect on how the interface binds.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Reflection.DefaultMemberAttribute("Item")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
    [System.Runtime.InteropServices.GuidAttribute("76118C70-FC09-11CD-8B57-080036181E02")]
    public interface Windows : System.Collections.IEnumerable
    {
        
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        SolidEdge.Framework.Interop.Application Application { [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] get; }
        
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        int Count { get; }
        
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        object Parent { [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.IDispatch)] get; }
        
        /// <summary>
        /// The element comes back as a plain IDispatch object, so a caller wanting the Window
        /// members casts it, which triggers a QueryInterface for the Window GUID.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(0)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object Item([System.Runtime.InteropServices.InAttribute(), System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Struct)] object Index);
        
        /// <summary>
        /// Same standard enumerator slot and marshaler as in ViewStyles; FRestricted and FHidden
        /// hide the member from type-library browsers without affecting foreach.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(-4)]
        [System.Runtime.InteropServices.TypeLibFuncAttribute(System.Runtime.InteropServices.TypeLibFuncFlags.FRestricted | System.Runtime.InteropServices.TypeLibFuncFlags.FHidden)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        new System.Collections.IEnumerator GetEnumerator();
    }
}
