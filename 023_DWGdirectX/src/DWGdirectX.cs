/*
 * Declares two COM interop interfaces that let managed code read and write settings kept by a COM
 * object. The first holds boolean switches. The second holds keyboard, hyperlink, insert-unit and
 * shortcut-menu settings. Neither type has a managed body: the runtime wraps the COM object and
 * forwards each accessor call to it, either through the interface layout or by dispatch id. Both
 * interfaces start with the same Application property at the same id, which returns the owning
 * application object.
 */
namespace DWGdirectX
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The Guid is the interface id the runtime passes to QueryInterface when a COM object is cast
    /// to this type, so it must match the id the object implements. The dual flag allows calls
    /// through the vtable or through IDispatch with the DispIds below.
    /// </summary>
    [ComImport, Guid("D5CF27D1-DDE4-4B5C-92F1-FD03FFA21B10"), TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual)]
    public interface IAcadPreferencesSystem
    {
        /// <summary>
        /// Because the interface is ComImport and dual, the order in which members are declared
        /// fixes their vtable slots. Inserting, removing or reordering a property shifts every
        /// later slot, and early-bound calls would then reach the wrong method.
        /// </summary>
        [DispId(0x60020000)]
        AcadApplication Application { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020000)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// The getter and setter share one DispId, so late-bound callers choose read or write by
        /// the invoke kind. The ids rise by two from one property to the next, and a new member
        /// needs an id not already in use.
        /// </summary>
        [DispId(0x60020001)]
        bool SingleDocumentMode { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020001)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020001)] [param: In] set; }
        [DispId(0x60020003)]
        bool DisplayOLEScale { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020003)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020003)] [param: In] set; }
        [DispId(0x60020005)]
        bool StoreSQLIndex { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020005)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020005)] [param: In] set; }
        [DispId(0x60020007)]
        bool TablesReadOnly { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020007)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020007)] [param: In] set; }
        [DispId(0x60020009)]
        bool EnableStartupDialog { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020009)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020009)] [param: In] set; }
        [DispId(0x6002000b)]
        bool BeepOnError { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002000b)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002000b)] [param: In] set; }
        [DispId(0x6002000d)]
        bool ShowWarningMessages { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002000d)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002000d)] [param: In] set; }
        [DispId(0x6002000f)]
        bool LoadAcadLspInAllDocuments { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002000f)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002000f)] [param: In] set; }
    }



    /// <summary>
    /// The same layout rules apply here as in the interface above: the Guid must match the object's
    /// interface id, and member order defines the vtable.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual), Guid("596952FF-2FEE-44E9-946E-B25F6F325DF4")]
    public interface IAcadPreferencesUser
    {
        [DispId(0x60020000)]
        AcadApplication Application { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020000)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// ComAliasName only records the type library's alias for the enum in metadata. The value
        /// itself crosses the boundary as the enum's underlying integer.
        /// </summary>
        [DispId(0x60020001), ComAliasName("DWGdirectX.AcKeyboardAccelerator")]
        AcKeyboardAccelerator KeyboardAccelerator { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020001)] [return: ComAliasName("DWGdirectX.AcKeyboardAccelerator")] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020001)] [param: In, ComAliasName("DWGdirectX.AcKeyboardAccelerator")] set; }
        [DispId(0x60020003), ComAliasName("DWGdirectX.AcKeyboardPriority")]
        AcKeyboardPriority KeyboardPriority { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020003)] [return: ComAliasName("DWGdirectX.AcKeyboardPriority")] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020003)] [param: In, ComAliasName("DWGdirectX.AcKeyboardPriority")] set; }
        [DispId(0x60020005)]
        bool HyperlinkDisplayCursor { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020005)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020005)] [param: In] set; }
        [DispId(0x60020007)]
        bool HyperlinkDisplayTooltip { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020007)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020007)] [param: In] set; }
        /// <summary>
        /// Source and target use the same enum type but are separate properties with their own
        /// DispIds, so each must be set on its own.
        /// </summary>
        [DispId(0x60020009), ComAliasName("DWGdirectX.AcInsertUnits")]
        AcInsertUnits ADCInsertUnitsDefaultSource { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020009)] [return: ComAliasName("DWGdirectX.AcInsertUnits")] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020009)] [param: In, ComAliasName("DWGdirectX.AcInsertUnits")] set; }
        [DispId(0x6002000b), ComAliasName("DWGdirectX.AcInsertUnits")]
        AcInsertUnits ADCInsertUnitsDefaultTarget { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002000b)] [return: ComAliasName("DWGdirectX.AcInsertUnits")] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002000b)] [param: In, ComAliasName("DWGdirectX.AcInsertUnits")] set; }
        [DispId(0x6002000d)]
        bool ShortCutMenuDisplay { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002000d)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002000d)] [param: In] set; }
        [DispId(0x6002000f), ComAliasName("DWGdirectX.AcDrawingAreaSCMDefault")]
        AcDrawingAreaSCMDefault SCMDefaultMode { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002000f)] [return: ComAliasName("DWGdirectX.AcDrawingAreaSCMDefault")] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002000f)] [param: In, ComAliasName("DWGdirectX.AcDrawingAreaSCMDefault")] set; }
        [DispId(0x60020011), ComAliasName("DWGdirectX.AcDrawingAreaSCMEdit")]
        AcDrawingAreaSCMEdit SCMEditMode { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020011)] [return: ComAliasName("DWGdirectX.AcDrawingAreaSCMEdit")] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020011)] [param: In, ComAliasName("DWGdirectX.AcDrawingAreaSCMEdit")] set; }
        [DispId(0x60020013), ComAliasName("DWGdirectX.AcDrawingAreaSCMCommand")]
        AcDrawingAreaSCMCommand SCMCommandMode { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020013)] [return: ComAliasName("DWGdirectX.AcDrawingAreaSCMCommand")] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020013)] [param: In, ComAliasName("DWGdirectX.AcDrawingAreaSCMCommand")] set; }
        [DispId(0x60020015)]
        bool SCMTimeMode { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020015)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020015)] [param: In] set; }
        /// <summary>
        /// This is a plain int passed by value, and the interface places no range on it; any check
        /// on the value would happen inside the COM object.
        /// </summary>
        [DispId(0x60020017)]
        int SCMTimeValue { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020017)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020017)] [param: In] set; }
    }
}
