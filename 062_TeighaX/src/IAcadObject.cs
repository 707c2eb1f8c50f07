#pragma warning disable 1591

namespace TeighaX
{
    using System;
    using System.Runtime.InteropServices;
    using System.Runtime.CompilerServices;
    
    
    /// <summary>
    /// FDual with FDispatchable lets callers bind either through the vtable or late through
    /// IDispatch. Because of ComImport, member order must match the unmanaged vtable, so members
    /// must not be reordered or inserted.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    [Guid("153A7BFD-AB55-48D4-81C7-22252D635ECE")]
    [ComImport()]
    public interface IAcadObject
    {
        [DispId(1024)]
        string Handle
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1024)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
        
        [DispId(1025)]
        string ObjectName
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1025)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
        
        /// <summary>
        /// Both outputs come back as VARIANTs (UnmanagedType.Struct), so callers receive boxed
        /// objects and must cast them. AppName is sent as a BSTR.
        /// </summary>
        [DispId(1026)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void GetXData([In()] [MarshalAs(UnmanagedType.BStr)] string AppName, [MarshalAs(UnmanagedType.Struct)] out object XDataType, [MarshalAs(UnmanagedType.Struct)] out object XDataValue);
        
        [DispId(1027)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetXData([In()] [MarshalAs(UnmanagedType.Struct)] object XDataType, [In()] [MarshalAs(UnmanagedType.Struct)] object XDataValue);
        
        [DispId(1028)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Delete();
        
        /// <summary>
        /// ComAliasName only records the type-library alias; the value itself is marshaled as a
        /// 64-bit long. ObjectID32 and OwnerID32 below return int-sized values.
        /// </summary>
        [DispId(1029)]
        [ComAliasName("TeighaX.LONG_PTR")]
        long ObjectID
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1029)]
            [return: ComAliasName("TeighaX.LONG_PTR")]
            get;
        }
        
        [DispId(1030)]
        object Application
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1030)]
            [return: MarshalAs(UnmanagedType.IDispatch)]
            get;
        }
        
        [DispId(1031)]
        IAcadDatabase Database
        {
            // FHidden only hides this getter from type-library browsers; it remains callable
            // through this interface.
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1031)]
            [TypeLibFunc(TypeLibFuncFlags.FHidden)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        
        [DispId(1032)]
        bool HasExtensionDictionary
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1032)]
            get;
        }
        
        [DispId(1033)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        IAcadDictionary GetExtensionDictionary();
        
        [DispId(1034)]
        [ComAliasName("TeighaX.LONG_PTR")]
        long OwnerID
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1034)]
            [return: ComAliasName("TeighaX.LONG_PTR")]
            get;
        }
        
        [DispId(1035)]
        object Document
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1035)]
            [return: MarshalAs(UnmanagedType.IDispatch)]
            get;
        }
        
        /// <summary>
        /// Late-bound callers find members by these DispId numbers, so the values must stay exactly
        /// as declared even where they jump, as from 1035 to 1141.
        /// </summary>
        [DispId(1141)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        void Erase();
        
        [DispId(1142)]
        int ObjectID32
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1142)]
            get;
        }
        
        [DispId(1143)]
        int OwnerID32
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1143)]
            get;
        }
    }
}
#pragma warning restore 1591
