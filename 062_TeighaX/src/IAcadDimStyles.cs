/*
 * Declares the managed view of the COM collection that holds a drawing's dimension styles. It
 * repeats the full IAcadObject member set first, in the same vtable order, and then adds the
 * collection members Item, Count, GetEnumerator and Add. Item hands out IAcadDimStyle wrappers,
 * and Add creates a new one from a name. Because declaration order fixes each vtable slot, any new
 * member has to go after Add.
 */
namespace TeighaX {
    using System;
    using System.Collections;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    /// DefaultMember names Item as the default member, matching DispId 0, so late-bound callers can
    /// index the collection without naming Item.
    /// </summary>
    [DefaultMemberAttribute("Item")]
    [GuidAttribute("DAB1760C-8402-4520-AD32-9396AEF1C677")]
    [ComImportAttribute()]
    [InterfaceTypeAttribute(ComInterfaceType.InterfaceIsDual)]
    [TypeLibTypeAttribute(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual)]
    public interface IAcadDimStyles : IAcadObject, IEnumerable {
        
        /// <summary>
        /// This block, through OwnerID32, copies IAcadObject's members and DispIds exactly, because
        /// a COM interop interface does not inherit its base's vtable slots.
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
        
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1026)]
        void GetXData([InAttribute()] [MarshalAs(UnmanagedType.BStr)] string AppName, [MarshalAs(UnmanagedType.Struct)] out object XDataType, [MarshalAs(UnmanagedType.Struct)] out object XDataValue);
        
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1027)]
        void SetXData([InAttribute()] [MarshalAs(UnmanagedType.Struct)] object XDataType, [InAttribute()] [MarshalAs(UnmanagedType.Struct)] object XDataValue);
        
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1028)]
        void Delete();
        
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
        /// Erase stays hidden and occupies a slot between Document and ObjectID32; reordering these
        /// members would break calls made through the vtable.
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
        /// DispId 0 is the COM default value member. Index travels as a VARIANT, so the managed
        /// signature leaves it to the server to decide what kinds of index it accepts.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(0)]
        [return: MarshalAs(UnmanagedType.Interface)]
        IAcadDimStyle Item([InAttribute()] [MarshalAs(UnmanagedType.Struct)] object Index);
        
        /// <summary>
        /// Count here uses DispId 1, the same number Name has on IAcadDimStyle; the numbers only
        /// need to be unique within one interface.
        /// </summary>
        [DispIdAttribute(1)]
        int Count {
            [MethodImplAttribute(MethodImplOptions.InternalCall)]
            [DispIdAttribute(1)]
            get;
        }
        
        /// <summary>
        /// DispId -4 is the standard COM ID for a new enumerator. The custom marshaler turns the
        /// server's IEnumVARIANT into an IEnumerator, which lets C# foreach walk the styles. The
        /// Hidden and Restricted flags keep it out of type library browsers.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(-4)]
        [TypeLibFuncAttribute((TypeLibFuncFlags.FHidden | TypeLibFuncFlags.FRestricted))]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, C" +
            "ustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50" +
            "a3a")]
        IEnumerator GetEnumerator();

        /// <summary>
        /// Add takes the new style's name as a BSTR and returns the created style as IAcadDimStyle;
        /// it sits last, so its vtable slot follows every member above.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(2)]
        [return: MarshalAs(UnmanagedType.Interface)]
        IAcadDimStyle Add([InAttribute()] [MarshalAs(UnmanagedType.BStr)] string Name);

    }
}
