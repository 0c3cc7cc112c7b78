''' <summary>
''' Gives a CefSharp browser a life-span handler whose callbacks do nothing. OnAfterCreated and
''' OnBeforeClose are empty, and DoClose and OnBeforePopup return the Visual Basic default of False,
''' so closing and popup creation go ahead under CefSharp's default handling.
''' </summary>
Public Class LifeSpanHandler
    Implements CefSharp.ILifeSpanHandler

    Public Sub OnAfterCreated(chromiumWebBrowser As CefSharp.IWebBrowser, browser As CefSharp.IBrowser) Implements CefSharp.ILifeSpanHandler.OnAfterCreated

    End Sub

    Public Sub OnBeforeClose(chromiumWebBrowser As CefSharp.IWebBrowser, browser As CefSharp.IBrowser) Implements CefSharp.ILifeSpanHandler.OnBeforeClose

    End Sub

    Public Function DoClose(chromiumWebBrowser As CefSharp.IWebBrowser, browser As CefSharp.IBrowser) As Boolean Implements CefSharp.ILifeSpanHandler.DoClose

    End Function

    Public Function OnBeforePopup(chromiumWebBrowser As CefSharp.IWebBrowser, browser As CefSharp.IBrowser, frame As CefSharp.IFrame, targetUrl As String, targetFrameName As String, targetDisposition As CefSharp.WindowOpenDisposition, userGesture As Boolean, popupFeatures As CefSharp.IPopupFeatures, windowInfo As CefSharp.IWindowInfo, browserSettings As CefSharp.IBrowserSettings, ByRef noJavascriptAccess As Boolean, ByRef newBrowser As CefSharp.IWebBrowser) As Boolean Implements CefSharp.ILifeSpanHandler.OnBeforePopup
        ' Setting newBrowser to Nothing leaves no managed control for the popup, so CEF opens it
        ' in a window of its own.
        newBrowser = Nothing
    End Function

End Class
