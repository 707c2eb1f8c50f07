/*
 * Declares the COM collection of UCS objects, through which managed code can look one up, count
 * them, add a new one and iterate them with foreach. It repeats the shared members of the
 * single-object interface, with the same DispIds and marshaling, then adds Item, Count,
 * GetEnumerator and Add. Item and Add both return the single-object interface. Every call is a
 * runtime stub that forwards to the native collection.
 */
using System.Runtime.InteropServices;

namespace TeighaX
{
    /// <summary>
    /// DefaultMember makes Item the default, so languages with default-member syntax turn
    /// collection(index) into an Item call. Inheriting IEnumerable is what lets C# foreach accept
    /// this interface. Declaration order fixes the vtable here too, so the shared block must stay
    /// ahead of Item, Count, GetEnumerator and Add, in that sequence.
    /// </summary>
    [System.Runtime.InteropServices.TypeLibTypeAttribute (System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    [System.Runtime.InteropServices.GuidAttribute ("B07B7A4C-A7D7-4116-BD27-D46030FDFE1B")]
    [System.Reflection.DefaultMemberAttribute ("Item")]
    [System.Runtime.InteropServices.ComImport]  
    public interface IAcadUCSs : IAcadObject, 
        System.Collections.IEnumerable
    {
        
        /// <summary>
        /// Handle through OwnerID32 are declared exactly as in the single-object interface,
        /// including DispIds and marshaling. These shared members here act on the collection object
        /// itself, not on any entry inside it.
        /// </summary>
        [System.Runtime.InteropServices.DispId (1024)]
        string Handle { 
            [System.Runtime.InteropServices.DispId (1024)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute (UnmanagedType.BStr)]
            [System.Runtime.CompilerServices.MethodImpl (System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get; }
        
        [System.Runtime.InteropServices.DispId (1025)]
        string ObjectName { 
            [System.Runtime.InteropServices.DispId (1025)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute (UnmanagedType.BStr)]
            [System.Runtime.CompilerServices.MethodImpl (System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get; }
        
        /// <summary>
        /// No index is taken, so these extended data apply to the collection object. The outputs
        /// are VARIANTs the caller must type-check.
        /// </summary>
        [System.Runtime.InteropServices.DispId (1026)]
        [System.Runtime.CompilerServices.MethodImpl (System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void GetXData ([System.Runtime.InteropServices.MarshalAsAttribute (UnmanagedType.BStr)] [System.Runtime.InteropServices.In] string AppName, [System.Runtime.InteropServices.MarshalAsAttribute (UnmanagedType.Struct)] out object XDataType, [System.Runtime.InteropServices.MarshalAsAttribute (UnmanagedType.Struct)] out object XDataValue);
        
        [System.Runtime.InteropServices.DispId (1027)]
        [System.Runtime.CompilerServices.MethodImpl (System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetXData ([System.Runtime.InteropServices.MarshalAsAttribute (UnmanagedType.Struct)] [System.Runtime.InteropServices.In] object XDataType, [System.Runtime.InteropServices.MarshalAsAttribute (UnmanagedType.Struct)] [System.Runtime.InteropServices.In] object XDataValue);
        
        [System.Runtime.InteropServices.DispId (1028)]
        [System.Runtime.CompilerServices.MethodImpl (System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Delete();
        
        /// <summary>
        /// A 64-bit long under the LONG_PTR alias and read-only, like every identifier on this
        /// interface.
        /// </summary>
        [System.Runtime.InteropServices.DispId (1029)]
        [System.Runtime.InteropServices.ComAliasName ("TeighaX.LONG_PTR")]
        long ObjectID { 
            [System.Runtime.InteropServices.DispId (1029)]
            [return: System.Runtime.InteropServices.ComAliasName ("TeighaX.LONG_PTR")]
            [System.Runtime.CompilerServices.MethodImpl (System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get; }
        
        [System.Runtime.InteropServices.DispId (1030)]
        object Application { 
            [System.Runtime.InteropServices.DispId (1030)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute (UnmanagedType.IDispatch)]
            [System.Runtime.CompilerServices.MethodImpl (System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get; }
        
        [System.Runtime.InteropServices.DispId (1031)]
        TeighaX.IAcadDatabase Database { 
            [System.Runtime.InteropServices.DispId (1031)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute (UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImpl (System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.TypeLibFuncAttribute (System.Runtime.InteropServices.TypeLibFuncFlags.FHidden)]
            get; }
        
        [System.Runtime.InteropServices.DispId (1032)]
        bool HasExtensionDictionary { 
            [System.Runtime.InteropServices.DispId (1032)]
            [System.Runtime.CompilerServices.MethodImpl (System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get; }
        
        [System.Runtime.InteropServices.DispId (1033)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute (UnmanagedType.Interface)]
        [System.Runtime.CompilerServices.MethodImpl (System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        TeighaX.IAcadDictionary GetExtensionDictionary();
        
        [System.Runtime.InteropServices.DispId (1034)]
        [System.Runtime.InteropServices.ComAliasName ("TeighaX.LONG_PTR")]
        long OwnerID { 
            [System.Runtime.InteropServices.DispId (1034)]
            [return: System.Runtime.InteropServices.ComAliasName ("TeighaX.LONG_PTR")]
            [System.Runtime.CompilerServices.MethodImpl (System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get; }
        
        [System.Runtime.InteropServices.DispId (1035)]
        object Document { 
            [System.Runtime.InteropServices.DispId (1035)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute (UnmanagedType.IDispatch)]
            [System.Runtime.CompilerServices.MethodImpl (System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get; }
        
        /// <summary>
        /// Hidden from browsers and placed after Document; its position, not DispId 1141, fixes its
        /// vtable slot.
        /// </summary>
        [System.Runtime.InteropServices.DispId (1141)]
        [System.Runtime.CompilerServices.MethodImpl (System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.TypeLibFuncAttribute (System.Runtime.InteropServices.TypeLibFuncFlags.FHidden)]
        void Erase();
        
        [System.Runtime.InteropServices.DispId (1142)]
        int ObjectID32 { 
            [System.Runtime.InteropServices.DispId (1142)]
            [System.Runtime.CompilerServices.MethodImpl (System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get; }
        
        [System.Runtime.InteropServices.DispId (1143)]
        int OwnerID32 { 
            [System.Runtime.InteropServices.DispId (1143)]
            [System.Runtime.CompilerServices.MethodImpl (System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get; }
        
        /// <summary>
        /// DispId 0 is the standard IDispatch default-value ID, which matches the DefaultMember
        /// attribute. The index goes in as a VARIANT, so any value compiles. The native side
        /// decides which values resolve to an entry, and an unknown one shows up as an exception on
        /// a failing HRESULT.
        /// </summary>
        [return: System.Runtime.InteropServices.MarshalAsAttribute (UnmanagedType.Interface)]
        [System.Runtime.InteropServices.DispId (0)]
        [System.Runtime.CompilerServices.MethodImpl (System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        TeighaX.IAcadUCS Item ([System.Runtime.InteropServices.MarshalAsAttribute (UnmanagedType.Struct)] [System.Runtime.InteropServices.In] object Index);
        
        /// <summary>
        /// Read-only, and each access is a separate native call rather than a cached value.
        /// </summary>
        [System.Runtime.InteropServices.DispId (1)]
        int Count { 
            [System.Runtime.InteropServices.DispId (1)]
            [System.Runtime.CompilerServices.MethodImpl (System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get; }
        
        /// <summary>
        /// DispId -4 is the standard IDispatch new-enumerator ID: the native side returns an
        /// IEnumVARIANT, which the custom marshaler wraps as a managed IEnumerator so foreach
        /// works. The new modifier hides the inherited IEnumerable.GetEnumerator behind this
        /// COM-backed one. FRestricted with FHidden keeps it out of view in type library tools.
        /// </summary>
        [System.Runtime.InteropServices.DispId (-4)]
        [System.Runtime.CompilerServices.MethodImpl (System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute (UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, Cu" +
            "stomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a" +
            "")]
        [System.Runtime.InteropServices.TypeLibFuncAttribute (System.Runtime.InteropServices.TypeLibFuncFlags.FRestricted | System.Runtime.InteropServices.TypeLibFuncFlags.FHidden)]
        new System.Collections.IEnumerator GetEnumerator();
        
        /// <summary>
        /// Creates an entry from three VARIANT arguments named as origin and axis points, plus a
        /// BSTR name. The result is returned through the single-object interface, so its Origin,
        /// XVector and YVector can be read at once. A failing native call surfaces as an exception.
        /// </summary>
        [return: System.Runtime.InteropServices.MarshalAsAttribute (UnmanagedType.Interface)]
        [System.Runtime.InteropServices.DispId (2)]
        [System.Runtime.CompilerServices.MethodImpl (System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        TeighaX.IAcadUCS Add ([System.Runtime.InteropServices.MarshalAsAttribute (UnmanagedType.Struct)] [System.Runtime.InteropServices.In] object Origin, [System.Runtime.InteropServices.MarshalAsAttribute (UnmanagedType.Struct)] [System.Runtime.InteropServices.In] object XAxisPoint, [System.Runtime.InteropServices.MarshalAsAttribute (UnmanagedType.Struct)] [System.Runtime.InteropServices.In] object YAxisPoint, [System.Runtime.InteropServices.MarshalAsAttribute (UnmanagedType.BStr)] [System.Runtime.InteropServices.In] string Name);
    }
}
