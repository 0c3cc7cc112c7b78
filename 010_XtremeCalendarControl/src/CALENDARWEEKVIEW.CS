namespace XtremeCalendarControl
{
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

// Dispatch interface CalendarWeekView
	[ComImport, Guid("C0DE1850-6BA7-4DC1-A39E-00891251E4C7"), TypeLibType(TypeLibTypeFlags.FDispatchable), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	public interface CalendarWeekView
	{
		[DispId(50)]
		string DayHeaderFormatLong{[MethodImpl(MethodImplOptions.InternalCall), DispId(50)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(50)] set;}
		[DispId(55)]
		string DayHeaderFormatMiddle{[MethodImpl(MethodImplOptions.InternalCall), DispId(55)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(55)] set;}
		[DispId(60)]
		string DayHeaderFormatShort{[MethodImpl(MethodImplOptions.InternalCall), DispId(60)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(60)] set;}
		[DispId(65)]
		string DayHeaderFormatShortest{[MethodImpl(MethodImplOptions.InternalCall), DispId(65)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(65)] set;}
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(98)]
		void ResetSelection();
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), TypeLibFunc(0x0040), DispId(99)]
		void SetSelection(
			DateTime Begin,
			DateTime End,
			bool AllDay);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), TypeLibFunc(0x0040), DispId(100)]
		bool GetSelection(
			ref DateTime Begin,
			ref DateTime End,
			ref bool AllDay);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), TypeLibFunc(0x0040), DispId(150)]
		bool GetSelectionV(
			[MarshalAs(UnmanagedType.Struct)] out object Begin,
			[MarshalAs(UnmanagedType.Struct)] out object End,
			[MarshalAs(UnmanagedType.Struct)] out object AllDay);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(101)]
		[return: MarshalAs(UnmanagedType.Interface)]
		CalendarHitTestInfo HitTest();
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(151)]
		[return: MarshalAs(UnmanagedType.Interface)]
		CalendarHitTestInfo HitTestEx(
			[ComAliasName("stdole.OLE_XPOS_PIXELS")] int x,
			[ComAliasName("stdole.OLE_YPOS_PIXELS")] int y);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(102)]
		void ShowDay(
			DateTime Day, 
			[In] bool Select = true);
		[IndexerName("Days"), DispId(0)]
		CalendarViewDay this[int nIndex]{[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0)] [return: MarshalAs(UnmanagedType.Interface)] get;}
		[DispId(103)]
		int DaysCount{[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(103)] get;}
		[DispId(110)]
		CalendarViewEvents GetSelectedEvents{[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(110)] [return: MarshalAs(UnmanagedType.Interface)] get;}
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(111)]
		void SelectViewEvent(
			[MarshalAs(UnmanagedType.Interface)] CalendarViewEvent ViewEvent, 
			bool Select);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(112)]
		void UnselectAllEvents();
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(113)]
		void EnableVScroll(bool bEnable);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(114)]
		void EnableHScroll(bool bEnable);
		[DispId(120)]
		bool CanCut{[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(120)] get;}
		[DispId(121)]
		bool CanCopy{[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(121)] get;}
		[DispId(122)]
		bool CanPaste{[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(122)] get;}
		[DispId(123)]
		bool CanUndo{[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(123)] get;}
		[DispId(124)]
		bool CanRedo{[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(124)] get;}
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(125)]
		void Cut();
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(126)]
		void Copy();
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(127)]
		void Paste();
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(128)]
		void Undo();
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(129)]
		void Redo();
		[DispId(130)]
		CalendarResources MultipleResources{[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(130)] [return: MarshalAs(UnmanagedType.Interface)] get;}
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(131)]
		void SetMultipleResources(
			[MarshalAs(UnmanagedType.Interface)] CalendarResources MultipleResources);
		[DispId(132)]
		CalendarViewSelection Selection{[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(132)] [return: MarshalAs(UnmanagedType.Interface)] get;}
		[DispId(133)]
		bool CanStartEdit{[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(133)] get;}
	}
}
