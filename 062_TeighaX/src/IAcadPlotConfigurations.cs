/*
 * Declares the managed view of a COM collection of plot configurations, so .NET code can call the
 * native object directly. It repeats the members of IAcadObject and then adds the collection
 * members: an indexed Item lookup, Count, an enumerator and Add. Every member is InternalCall, so
 * the runtime forwards each call to the COM object and has no managed body. Member order and
 * DispIds must match the type library, because the dual interface is called by vtable slot as well
 * as by dispatch id.
 */
using System;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Collections;

namespace TeighaX
{
	/// <summary>
	/// ComImport lets the runtime bind this interface to an existing COM object. FDual means it can
	/// be called through vtable slots or through IDispatch, and DefaultMember marks Item as the
	/// default member.
	/// </summary>
	[
	ComImport,
	DefaultMember("Item"),
	Guid("38436519-BF47-4848-B6B2-CB6944F167D3"), 
	TypeLibType((System.Int16)(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual))  
	]
	public interface IAcadPlotConfigurations : TeighaX.IAcadObject, IEnumerable
	{
		/// <summary>
		/// The inherited members are declared again with new, in type-library order, because COM
		/// interop does not place base interface methods into a derived interface's vtable. Adding,
		/// removing or moving any member shifts every later slot.
		/// </summary>
		[DispId(0x400)]
		new string Handle
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(0x400)]
			[return:MarshalAs(UnmanagedType.BStr)] 
			get;
		}
		[DispId(0x401)]
		new string ObjectName
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(0x401)]
			[return:MarshalAs(UnmanagedType.BStr)] 
			get;
		}
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(0x402)]
		new void GetXData
		(
			[In, MarshalAs(UnmanagedType.BStr)]  
			string AppName, 
			[MarshalAs(UnmanagedType.Struct)]  
			out object XDataType, 
			[MarshalAs(UnmanagedType.Struct)]  
			out object XDataValue
		);
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(0x403)]
		new void SetXData
		(
			[In, MarshalAs(UnmanagedType.Struct)]  
			object XDataType,
			[In, MarshalAs(UnmanagedType.Struct)] 
			object XDataValue
		);
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(0x404)]
		new void Delete();
		/// <summary>
		/// The id is declared with the LONG_PTR alias and typed as a 64-bit long, while ObjectID32
		/// further down returns it as a 32-bit int.
		/// </summary>
		[DispId(0x405)]
		[ComAliasName("TeighaX.LONG_PTR")] 
		new long ObjectID
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(0x405)]
			[return:ComAliasName("TeighaX.LONG_PTR")] 
			get;
		}
		[DispId(0x406)]
		new object Application
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(0x406)]
			[return:MarshalAs(UnmanagedType.IDispatch)] 
			get;
		}
		[DispId(0x407)]
		new IAcadDatabase Database
		{
			[TypeLibFunc((System.Int16)(TypeLibFuncFlags.FHidden))] 
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(0x407)]
			[return:MarshalAs(UnmanagedType.Interface)] 
			get;
		}
		[DispId(0x408)]
		new bool HasExtensionDictionary
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(0x408)]
			get;
		}
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(0x409)]
		[return:MarshalAs(UnmanagedType.Interface)] 
		new IAcadDictionary GetExtensionDictionary();
		[DispId(0x40a)]
		[ComAliasName("TeighaX.LONG_PTR")] 
		new long OwnerID
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(0x40a)]
			[return:ComAliasName("TeighaX.LONG_PTR")]
			get;
		}
		[DispId(0x40b)]
		new object Document
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(0x40b)]
			[return:MarshalAs(UnmanagedType.IDispatch)] 
			get;
		}
		[DispId(0x475)]
		[TypeLibFunc((System.Int16)(TypeLibFuncFlags.FHidden))] 
		[MethodImpl(MethodImplOptions.InternalCall)]
		new void Erase();
		[DispId(0x476)]
		new int ObjectID32
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(0x476)]
			get;
		}
		[DispId(0x477)]
		new int OwnerID32
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(0x477)]
			get;
		}
		/// <summary>
		/// DispId 0 is the default member for late-bound callers. Index is marshalled as a VARIANT,
		/// so the caller's value reaches the native side as a variant.
		/// </summary>
		[DispId(0x00)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return:MarshalAs(UnmanagedType.Interface)] 
		IAcadPlotConfiguration Item
		(
			[In, MarshalAs(UnmanagedType.Struct)] 
			object Index
		);

		[DispId(0x01)]
		int Count
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(0x01)]
			get;
		}

		/// <summary>
		/// DispId -4 is the standard new-enum id. The custom marshaler wraps the returned
		/// IEnumVARIANT as an IEnumerator, which lets foreach walk the collection.
		/// </summary>
		[DispId(-4)]
		[TypeLibFunc((System.Int16)(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden))] // TLBFUNCFLAG TLBFUNCFLAG_FRESTRICTED | TLBFUNCFLAG_FHIDDEN
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		new IEnumerator GetEnumerator();

		/// <summary>
		/// ModelType is optional, so callers may leave it out and C# then passes Type.Missing.
		/// </summary>
		[DispId(0x02)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return:MarshalAs(UnmanagedType.Interface)] 
		IAcadPlotConfiguration Add
		(
			[In, MarshalAs(UnmanagedType.BStr)]  
			string Name,
			[Optional] 
			[In, MarshalAs(UnmanagedType.Struct)]  
			object ModelType
		);		
	}
}
