/*
 * Declares the managed view of a dual COM interface so .NET code can call a native sort-entities
 * table object through the runtime's COM wrappers. No member has a managed body: ComImport with
 * InternalCall makes the runtime forward every call to the COM object and convert arguments as the
 * MarshalAs attributes specify. The inherited IAcadObject members are redeclared with their
 * original DispIds, followed by nine draw-order members numbered 1 to 9.
 */
namespace TeighaX
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// COM interface (IAcadSortentsTable)
    /// 
    /// IID: {04C4F44E-99B7-490B-8823-F68ED45A487B}
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    [Guid("04C4F44E-99B7-490B-8823-F68ED45A487B")]
    [ComImport]
    public interface IAcadSortentsTable : IAcadObject
    {
        /// <summary>
        /// COM interop does not place base-interface members in a derived ComImport interface's
        /// vtable, so each inherited member is redeclared with new, in order. Declaration order
        /// fixes the native slot order, so reordering or removing a member makes later calls land
        /// on the wrong native method.
        /// </summary>
        [DispId(1024)]
        new string Handle
        {
            // The BStr return is copied into a managed string and the native buffer is released by
            // the marshaller.
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            [DispId(1024)]
            get;
        }

        [DispId(1025)]
        new string ObjectName
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            [DispId(1025)]
            get;
        }

        /// <summary>
        /// Both out parameters arrive as VARIANTs and become managed objects; a SAFEARRAY arrives
        /// as a managed array.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1026)]
        new void GetXData([In] [MarshalAs(UnmanagedType.BStr)] string AppName, [MarshalAs(UnmanagedType.Struct)] out object XDataType, [MarshalAs(UnmanagedType.Struct)] out object XDataValue);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1027)]
        new void SetXData([In] [MarshalAs(UnmanagedType.Struct)] object XDataType, [In] [MarshalAs(UnmanagedType.Struct)] object XDataValue);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1028)]
        new void Delete();

        /// <summary>
        /// The LONG_PTR alias maps to a 64-bit long here; ObjectID32 below exposes a separate
        /// 32-bit int property.
        /// </summary>
        [DispId(1029)]
        [ComAliasName("TeighaX.LONG_PTR")]
        new long ObjectID
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: ComAliasName("TeighaX.LONG_PTR")]
            [DispId(1029)]
            get;
        }

        /// <summary>
        /// Returned as a bare IDispatch, so callers must cast or late-bind to reach its members.
        /// </summary>
        [DispId(1030)]
        new object Application
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.IDispatch)]
            [DispId(1030)]
            get;
        }

        [DispId(1031)]
        new IAcadDatabase Database
        {
            // FHidden only hides this member from type-library browsers; it can still be called.
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Interface)]
            [TypeLibFunc(TypeLibFuncFlags.FHidden)]
            [DispId(1031)]
            get;
        }

        [DispId(1032)]
        new bool HasExtensionDictionary
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1032)]
            get;
        }

        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(1033)]
        new IAcadDictionary GetExtensionDictionary();

        [DispId(1034)]
        [ComAliasName("TeighaX.LONG_PTR")]
        new long OwnerID
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: ComAliasName("TeighaX.LONG_PTR")]
            [DispId(1034)]
            get;
        }

        [DispId(1035)]
        new object Document
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.IDispatch)]
            [DispId(1035)]
            get;
        }

        /// <summary>
        /// DispIds jump from 1035 to 1141 here; the numbers must match the native type library, not
        /// be renumbered.
        /// </summary>
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1141)]
        new void Erase();

        [DispId(1142)]
        new int ObjectID32
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1142)]
            get;
        }

        [DispId(1143)]
        new int OwnerID32
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1143)]
            get;
        }

        /// <summary>
        /// The managed argument is wrapped in a VARIANT, so an object[] goes over as a SAFEARRAY of
        /// VARIANTs.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        void MoveToBottom([In] [MarshalAs(UnmanagedType.Struct)] object Objects);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        void MoveToTop([In] [MarshalAs(UnmanagedType.Struct)] object Objects);

        /// <summary>
        /// Target crosses as a raw interface pointer, so a managed wrapper for the native entity
        /// must be passed.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        void MoveBelow([In] [MarshalAs(UnmanagedType.Struct)] object Objects, [In] [MarshalAs(UnmanagedType.Interface)] IAcadEntity Target);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(4)]
        void MoveAbove([In] [MarshalAs(UnmanagedType.Struct)] object Objects, [In] [MarshalAs(UnmanagedType.Interface)] IAcadEntity Target);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(5)]
        void SwapOrder([In] [MarshalAs(UnmanagedType.Interface)] IAcadEntity Object1, [In] [MarshalAs(UnmanagedType.Interface)] IAcadEntity Object2);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(6)]
        IAcadBlock Block();

        /// <summary>
        /// The bool parameter is sent as a VARIANT_BOOL, the default for COM interop interfaces.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(7)]
        void GetFullDrawOrder([MarshalAs(UnmanagedType.Struct)] out object Objects, [In] bool honorSortentsSysvar);

        /// <summary>
        /// Passed by ref: the caller's VARIANT goes in and the variable is overwritten with the
        /// VARIANT the object returns.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(8)]
        void GetRelativeDrawOrder([In] [Out] [MarshalAs(UnmanagedType.Struct)] ref object Objects, [In] bool honorSortentsSysvar);

        /// <summary>
        /// Input-only VARIANT; nothing is written back into the caller's argument.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(9)]
        void SetRelativeDrawOrder([In] [MarshalAs(UnmanagedType.Struct)] object Objects);
    }
}
