/*
 * Declares a COM dispatch interface for reading and writing settings through one object. It is
 * first bound to an XML section, a registry section or a binary file, and then values are
 * exchanged by property name. GetSection returns a further PropExchange for a sub-section. Each
 * CreateAs call receives a Loading flag, and the Loading property exposes it again as read-only.
 */
using System;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
	/// <summary>
	/// DefaultMember together with DispId 0, the standard default-value id, makes Value the member
	/// used when the object itself is read or assigned through late binding.
	/// </summary>
	[Guid("C0DE1850-1659-4A68-B826-DAFCAB16E824")]
	[DefaultMember("Value")]
	[TypeLibType(TypeLibTypeFlags.FDispatchable)]
	[ComImport]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	public interface PropExchange
	{
		[DispId(0)]
		object Value { [DispId(0), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(0), MethodImpl(MethodImplOptions.InternalCall)] set; }

		[DispId(11)]
		string Encoding { [DispId(11), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(11), MethodImpl(MethodImplOptions.InternalCall)] set; }

		/// <summary>
		/// The three CreateAs methods share one shape: a Loading flag, then a section name or a
		/// path, with a bool result the caller can check.
		/// </summary>
		[DispId(1)]
		[MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
		bool CreateAsXML(bool Loading, [MarshalAs(UnmanagedType.BStr)] string Section);

		[DispId(2)]
		[MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
		bool CreateAsRegistry(bool Loading, [MarshalAs(UnmanagedType.BStr)] string Section);

		[DispId(3)]
		[MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
		bool CreateAsBinaryFile(bool Loading, [MarshalAs(UnmanagedType.BStr)] string Path);

		[DispId(4)]
		[MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
		bool LoadFromFile([MarshalAs(UnmanagedType.BStr)] string Path);

		[DispId(5)]
		[MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
		void SaveToFile([MarshalAs(UnmanagedType.BStr)] string Path);

		/// <summary>
		/// Returns another PropExchange, so sections nest: calling GetSection on the result goes
		/// down one more level.
		/// </summary>
		[DispId(7)]
		[MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
		[return: MarshalAs(UnmanagedType.Interface)]
		PropExchange GetSection([MarshalAs(UnmanagedType.BStr)] string Section);

		/// <summary>
		/// Value is passed by ref so the callee can replace the caller's variable, while
		/// DefaultValue is passed separately by value. ExchangeInt follows the same pattern for
		/// ints.
		/// </summary>
		[DispId(8)]
		[MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
		void ExchangeString([MarshalAs(UnmanagedType.BStr)] string PropName, [MarshalAs(UnmanagedType.BStr)] ref string Value, [MarshalAs(UnmanagedType.BStr)] string DefaultValue);

		[DispId(9)]
		[MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
		void ExchangeInt([MarshalAs(UnmanagedType.BStr)] string PropName, ref int Value, int DefaultValue);

		[DispId(12)]
		bool Loading { [DispId(12), MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)] get; }

		[DispId(13)]
		bool Valid { [DispId(13), MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)] get; }

		[DispId(14)]
		[MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
		void EmptySection();
	}
}
