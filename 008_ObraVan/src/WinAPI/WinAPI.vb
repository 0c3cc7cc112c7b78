Imports System.Runtime.InteropServices

Namespace WinAPI

#Region "Windows API Structures"
    ''' <summary>
    ''' Coordinates of a window being moved.
    ''' </summary>
    Public Structure RECT
        Public left As Long         ' upper left x
        Public top As Long          ' upper left y
        Public right As Long        ' lower right x
        Public bottom As Long       ' lower right y
    End Structure

    ''' <summary>
    ''' Sequential layout keeps fields in declared order, which must match the Win32 CWPSTRUCT that
    ''' a WH_CALLWNDPROC hook receives through lParam.
    ''' </summary>
    <Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential)> _
    Public Structure CWPSTRUCT
        ''' <summary>
        ''' IntPtr sizes lParam and wParam to the process: 4 bytes in 32-bit and 8 in 64-bit.
        ''' </summary>
        Public lParam As IntPtr
        Public wParam As IntPtr
        Public message As Integer
        ''' <summary>
        ''' Handle of the window the message is addressed to.
        ''' </summary>
        Public hWnd As IntPtr
    End Structure
#End Region

#Region "Windows API Declarations"
    ''' <summary>
    ''' Delegate declaration for a callback function
    ''' (A delegate is analogous to a function pointer in C++)
    ''' </summary>
    ''' <param name="code"></param>
    ''' <param name="wParam"></param>
    ''' <param name="lParam"></param>
    ''' <remarks>
    ''' All function pointers passed to the Windows API must be of the HookProc delegate type,
    ''' which in .NET you must obtain from an AddressOf expression
    ''' </remarks>
    Delegate Function HookProc(ByVal code As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
#End Region

End Namespace
