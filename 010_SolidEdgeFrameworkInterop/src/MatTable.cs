/*
 * Declares a dispatch-based COM interface for reading the application's material table. It returns
 * the material list together with its count, and the folder path where materials are kept.
 * GetMaterialList is the default member, at dispatch ID 0.
 */
namespace SolidEdge.Framework.Interop
{
    /// <summary>
    /// Local COM contract for the material table, matched to the running application by this GUID,
    /// so the GUID and dispatch IDs must match the application's library exactly or calls fail.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("E25441E6-A8EC-4907-B3C5-0454EE164E1D")]
    [System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
    [System.Reflection.DefaultMember("GetMaterialList")]
    public partial interface MatTable
    {
        /// <summary>
        /// The runtime supplies this body, so there is no managed implementation. The count arrives
        /// as a 32-bit integer, while the list arrives as a VARIANT unwrapped to object, so callers
        /// must check its actual type before use.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        [System.Runtime.InteropServices.DispId(0)]
        void GetMaterialList([System.Runtime.InteropServices.Out()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.I4)] out System.Int32 plNumMaterials, [System.Runtime.InteropServices.Out()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] out System.Object listOfMaterials);

        /// <summary>
        /// The folder path comes back as a BSTR and is converted to a managed string.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        [System.Runtime.InteropServices.DispId(29)]
        void GetMaterialsFolderPath([System.Runtime.InteropServices.Out()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] out System.String bstrMtlFolderPath);
    }
}
