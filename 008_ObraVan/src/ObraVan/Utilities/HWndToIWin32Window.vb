' Wraps a raw window handle as IWin32Window so it can be passed where Windows Forms expects an
' owner window, such as ShowDialog.
Imports System.Windows.Forms

Namespace ObraVan.Utilities
    Public Class HWndToIWin32Window
        Implements IWin32Window

        Private m_hwnd As IntPtr    'window handle

        Public Sub New(ByVal pHWnd As IntPtr)
            m_hwnd = pHWnd
        End Sub

        Public ReadOnly Property Handle() As System.IntPtr Implements System.Windows.Forms.IWin32Window.Handle
            Get
                Return m_hwnd
            End Get
        End Property


    End Class
End Namespace
