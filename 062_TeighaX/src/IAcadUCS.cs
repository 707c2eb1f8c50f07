/*
 * Declares the COM view of one UCS so managed code can call a native object through the runtime's
 * COM wrapper. Every member is a runtime-supplied stub with no managed body; each call goes
 * straight to the native implementation. The members from Handle to OwnerID32 are also declared,
 * identically, on the collection interface alongside. Name, Origin, XVector, YVector and
 * GetUCSMatrix follow them. Geometric values travel as VARIANTs typed as object, so the compiler
 * checks nothing about their shape and callers must match what the native side expects.
 */
using System.Runtime.InteropServices;

namespace TeighaX
{
    /// <summary>
    /// A dual interface, so callers may bind early through the vtable or late through IDispatch
    /// using each member's DispId. The runtime builds a ComImport interface's vtable from the
    /// members declared on it, in declaration order. Reordering, inserting or removing any member
    /// shifts every later slot and sends early-bound calls to the wrong native method.
    /// </summary>
    [System.Runtime.InteropServices.TypeLibTypeAttribute (System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    [System.Runtime.InteropServices.GuidAttribute ("F5F78A02-09C6-49EB-812A-04B5ACC46F71")]
    [System.Runtime.InteropServices.ComImport]  
    public interface IAcadUCS : IAcadObject
    {
        
        /// <summary>
        /// The getter repeats the property's DispId so IDispatch callers reach it by that number.
        /// None of these members uses PreserveSig, so a failing HRESULT from the native call
        /// arrives as an exception, not a return code.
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
        /// AppName goes in as a BSTR and both outputs come back as VARIANTs boxed in object, so the
        /// caller must check their runtime types before use.
        /// </summary>
        [System.Runtime.InteropServices.DispId (1026)]
        [System.Runtime.CompilerServices.MethodImpl (System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void GetXData ([System.Runtime.InteropServices.MarshalAsAttribute (UnmanagedType.BStr)] [System.Runtime.InteropServices.In] string AppName, [System.Runtime.InteropServices.MarshalAsAttribute (UnmanagedType.Struct)] out object XDataType, [System.Runtime.InteropServices.MarshalAsAttribute (UnmanagedType.Struct)] out object XDataValue);
        
        /// <summary>
        /// Takes the type and value halves as two separate VARIANTs, the same pair GetXData hands
        /// back. A null argument is marshaled as an empty VARIANT rather than rejected on the
        /// managed side.
        /// </summary>
        [System.Runtime.InteropServices.DispId (1027)]
        [System.Runtime.CompilerServices.MethodImpl (System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetXData ([System.Runtime.InteropServices.MarshalAsAttribute (UnmanagedType.Struct)] [System.Runtime.InteropServices.In] object XDataType, [System.Runtime.InteropServices.MarshalAsAttribute (UnmanagedType.Struct)] [System.Runtime.InteropServices.In] object XDataValue);
        
        [System.Runtime.InteropServices.DispId (1028)]
        [System.Runtime.CompilerServices.MethodImpl (System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Delete();
        
        /// <summary>
        /// ComAliasName only records the type library's LONG_PTR name. The managed type is a 64-bit
        /// long, so the value fits in 32- and 64-bit processes alike. ObjectID32 further down is a
        /// separate 32-bit int property.
        /// </summary>
        [System.Runtime.InteropServices.DispId (1029)]
        [System.Runtime.InteropServices.ComAliasName ("TeighaX.LONG_PTR")]
        long ObjectID { 
            [System.Runtime.InteropServices.DispId (1029)]
            [return: System.Runtime.InteropServices.ComAliasName ("TeighaX.LONG_PTR")]
            [System.Runtime.CompilerServices.MethodImpl (System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get; }
        
        /// <summary>
        /// Returned through IDispatch as a plain object, so it can only be used late-bound or after
        /// a cast to an interface the caller knows it supports.
        /// </summary>
        [System.Runtime.InteropServices.DispId (1030)]
        object Application { 
            [System.Runtime.InteropServices.DispId (1030)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute (UnmanagedType.IDispatch)]
            [System.Runtime.CompilerServices.MethodImpl (System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get; }
        
        /// <summary>
        /// FHidden only hides the getter from type library browsers; managed code can still call it
        /// like any other member.
        /// </summary>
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
        /// DispId 1141 sits far from its neighbours, but the vtable slot comes from this position
        /// after Document, not from the DispId.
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
        /// The getter and setter share DispId 1, and IDispatch tells them apart by the property-get
        /// or property-put flag. The same number on Count in the collection interface does not
        /// clash, because dispatch IDs are scoped per interface.
        /// </summary>
        [System.Runtime.InteropServices.DispId (1)]
        string Name { 
            [System.Runtime.InteropServices.DispId (1)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute (UnmanagedType.BStr)]
            [System.Runtime.CompilerServices.MethodImpl (System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            
            [System.Runtime.InteropServices.DispId (1)]
            [param: System.Runtime.InteropServices.In]
            [param: System.Runtime.InteropServices.MarshalAsAttribute (UnmanagedType.BStr)]
            [System.Runtime.CompilerServices.MethodImpl (System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set; }
        
        /// <summary>
        /// Origin, XVector and YVector each pass their whole value as one VARIANT in both
        /// directions, so an assignment replaces the whole value in a single native call.
        /// </summary>
        [System.Runtime.InteropServices.DispId (2)]
        object Origin { 
            [System.Runtime.InteropServices.DispId (2)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute (UnmanagedType.Struct)]
            [System.Runtime.CompilerServices.MethodImpl (System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            
            [System.Runtime.InteropServices.DispId (2)]
            [param: System.Runtime.InteropServices.In]
            [param: System.Runtime.InteropServices.MarshalAsAttribute (UnmanagedType.Struct)]
            [System.Runtime.CompilerServices.MethodImpl (System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set; }
        
        [System.Runtime.InteropServices.DispId (3)]
        object XVector { 
            [System.Runtime.InteropServices.DispId (3)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute (UnmanagedType.Struct)]
            [System.Runtime.CompilerServices.MethodImpl (System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            
            [System.Runtime.InteropServices.DispId (3)]
            [param: System.Runtime.InteropServices.In]
            [param: System.Runtime.InteropServices.MarshalAsAttribute (UnmanagedType.Struct)]
            [System.Runtime.CompilerServices.MethodImpl (System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set; }
        
        [System.Runtime.InteropServices.DispId (4)]
        object YVector { 
            [System.Runtime.InteropServices.DispId (4)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute (UnmanagedType.Struct)]
            [System.Runtime.CompilerServices.MethodImpl (System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            
            [System.Runtime.InteropServices.DispId (4)]
            [param: System.Runtime.InteropServices.In]
            [param: System.Runtime.InteropServices.MarshalAsAttribute (UnmanagedType.Struct)]
            [System.Runtime.CompilerServices.MethodImpl (System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set; }
        
        /// <summary>
        /// Returns the matrix as a single VARIANT in object form. Its element layout is set by the
        /// native side, so check the runtime type before indexing into it.
        /// </summary>
        [return: System.Runtime.InteropServices.MarshalAsAttribute (UnmanagedType.Struct)]
        [System.Runtime.InteropServices.DispId (5)]
        [System.Runtime.CompilerServices.MethodImpl (System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        object GetUCSMatrix();
    }
}
