/*
 * Declares the managed view of a COM dimension style object so .NET code can call into the native
 * TeighaX server. The runtime builds a wrapper at run time and routes every call to the COM
 * object's vtable or to IDispatch by the listed DispId. The members inherited from IAcadObject are
 * declared again here, in the same order and with the same DispIds, because a ComImport interface
 * takes its vtable layout only from its own declarations. Only the last two members are specific
 * to dimension styles.
 */
namespace TeighaX {
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    /// The GUID must match the interface ID the server registers, and the dual flags let one object
    /// answer both early-bound vtable calls and late-bound IDispatch calls.
    /// </summary>
    [GuidAttribute("F1E716A4-FBC3-4893-A8C4-5E59A537D7CE")]
    [ComImportAttribute()]
    [InterfaceTypeAttribute(ComInterfaceType.InterfaceIsDual)]
    [TypeLibTypeAttribute(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual)]
    public interface IAcadDimStyle : IAcadObject {
        
        /// <summary>
        /// The DispIds from 1024 onward repeat those of IAcadObject, so a late-bound caller reaches
        /// the same members whether it holds this interface or the base one.
        /// </summary>
        [DispIdAttribute(1024)]
        string Handle {
            [MethodImplAttribute(MethodImplOptions.InternalCall)]
            [DispIdAttribute(1024)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
        
        [DispIdAttribute(1025)]
        string ObjectName {
            [MethodImplAttribute(MethodImplOptions.InternalCall)]
            [DispIdAttribute(1025)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
        
        /// <summary>
        /// AppName picks which extended data to read; both out parameters come back as VARIANTs, so
        /// callers must cast the returned objects themselves.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1026)]
        void GetXData([InAttribute()] [MarshalAs(UnmanagedType.BStr)] string AppName, [MarshalAs(UnmanagedType.Struct)] out object XDataType, [MarshalAs(UnmanagedType.Struct)] out object XDataValue);
        
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1027)]
        void SetXData([InAttribute()] [MarshalAs(UnmanagedType.Struct)] object XDataType, [InAttribute()] [MarshalAs(UnmanagedType.Struct)] object XDataValue);
        
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1028)]
        void Delete();
        
        /// <summary>
        /// ComAliasName records the type library alias LONG_PTR, while the managed type is a 64-bit
        /// long; ObjectID32 further down returns an int instead.
        /// </summary>
        [DispIdAttribute(1029)]
        [ComAliasNameAttribute("TeighaX.LONG_PTR")]
        long ObjectID {
            [MethodImplAttribute(MethodImplOptions.InternalCall)]
            [DispIdAttribute(1029)]
            [return: ComAliasNameAttribute("TeighaX.LONG_PTR")]
            get;
        }
        
        [DispIdAttribute(1030)]
        object Application {
            [MethodImplAttribute(MethodImplOptions.InternalCall)]
            [DispIdAttribute(1030)]
            [return: MarshalAs(UnmanagedType.IDispatch)]
            get;
        }
        
        [DispIdAttribute(1031)]
        IAcadDatabase Database {
            [MethodImplAttribute(MethodImplOptions.InternalCall)]
            [DispIdAttribute(1031)]
            [TypeLibFuncAttribute(TypeLibFuncFlags.FHidden)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        
        [DispIdAttribute(1032)]
        bool HasExtensionDictionary {
            [MethodImplAttribute(MethodImplOptions.InternalCall)]
            [DispIdAttribute(1032)]
            get;
        }
        
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1033)]
        [return: MarshalAs(UnmanagedType.Interface)]
        IAcadDictionary GetExtensionDictionary();
        
        [DispIdAttribute(1034)]
        [ComAliasNameAttribute("TeighaX.LONG_PTR")]
        long OwnerID {
            [MethodImplAttribute(MethodImplOptions.InternalCall)]
            [DispIdAttribute(1034)]
            [return: ComAliasNameAttribute("TeighaX.LONG_PTR")]
            get;
        }
        
        [DispIdAttribute(1035)]
        object Document {
            [MethodImplAttribute(MethodImplOptions.InternalCall)]
            [DispIdAttribute(1035)]
            [return: MarshalAs(UnmanagedType.IDispatch)]
            get;
        }
        
        /// <summary>
        /// Hidden in the type library, yet it still holds a vtable slot, so removing it would shift
        /// every member declared after it.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1141)]
        [TypeLibFuncAttribute(TypeLibFuncFlags.FHidden)]
        void Erase();
        
        [DispIdAttribute(1142)]
        int ObjectID32 {
            [MethodImplAttribute(MethodImplOptions.InternalCall)]
            [DispIdAttribute(1142)]
            get;
        }
        
        [DispIdAttribute(1143)]
        int OwnerID32 {
            [MethodImplAttribute(MethodImplOptions.InternalCall)]
            [DispIdAttribute(1143)]
            get;
        }
        
        /// <summary>
        /// Name has a setter as well as a getter, both under DispId 1, and each passes the text as
        /// a BSTR.
        /// </summary>
        [DispIdAttribute(1)]
        string Name {
            [MethodImplAttribute(MethodImplOptions.InternalCall)]
            [DispIdAttribute(1)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [MethodImplAttribute(MethodImplOptions.InternalCall)]
            [DispIdAttribute(1)]
            [param: InAttribute()]
            [param: MarshalAs(UnmanagedType.BStr)]
            set;
        }
        
        /// <summary>
        /// The source is passed as a raw IDispatch object, not as IAcadDimStyle, so the managed
        /// signature does not check its type.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(2)]
        void CopyFrom([InAttribute()] [MarshalAs(UnmanagedType.IDispatch)] object StyleSource);
    }
}
