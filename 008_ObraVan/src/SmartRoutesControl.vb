Imports CefSharp
Imports CefSharp.WinForms

''' <summary>
''' The browser host BingAjaxControl shows its map in: it writes the map page into a Chromium browser, binds the
''' control's object for scripting so the page's script can call back ("smartRoutes.…"), and runs the page's
''' functions for the control (Browser.Document.InvokeScript). JSIsLoaded tells whether the page's script answered
''' its load test; SessionKey holds the map's session key once the page hands it over.
''' </summary>
Public Class SmartRoutesControl
    Inherits UserControl

    ''' <summary>The name the page's script reaches the object for scripting by.</summary>
    Public Const ScriptObjectName As String = "smartRoutes"

    Private WithEvents mBrowser As ChromiumWebBrowser
    Private mObjectForScripting As Object = Nothing
    Private mJSIsLoaded As Boolean = False

    Public Sub New()
        mBrowser = New ChromiumWebBrowser("about:blank") With {.Dock = DockStyle.Fill}
        mBrowser.LifeSpanHandler = New LifeSpanHandler
        Controls.Add(mBrowser)
    End Sub

    Public Property SessionKey As String = Nothing

    Public ReadOnly Property JSIsLoaded As Boolean
        Get
            Return mJSIsLoaded
        End Get
    End Property

    ''' <summary>
    ''' The object whose public methods the page's script calls; bound once, when first set.
    ''' </summary>
    Public Property MyObjectForScripting As Object
        Get
            Return mObjectForScripting
        End Get
        Set(value As Object)
            If value IsNot Nothing AndAlso mObjectForScripting Is Nothing Then
                mBrowser.JavascriptObjectRepository.Register(ScriptObjectName, value, False)
            End If
            mObjectForScripting = value
        End Set
    End Property

    ''' <summary>
    ''' The page's answer to its load test, handed on by the object for scripting.
    ''' </summary>
    Public Sub LoadTestResponse(isLoaded As Boolean)
        mJSIsLoaded = isLoaded
    End Sub

    ''' <summary>
    ''' Loads a new page: until its script answers the load test the page counts as not loaded.
    ''' </summary>
    Public Sub WritePageContent(content As String)
        mJSIsLoaded = False
        mBrowser.LoadHtml(content, "http://smartroutes.localhost/")
    End Sub

    ''' <summary>
    ''' Once the page is loaded its script is asked whether the map is ready; it answers through
    ''' LoadTestResponse on the object for scripting.
    ''' </summary>
    Private Sub mBrowser_FrameLoadEnd(sender As Object, e As FrameLoadEndEventArgs) Handles mBrowser.FrameLoadEnd
        mBrowser.ExecuteScriptAsync("testIfPageIsLoaded();")
    End Sub

    ''' <summary>
    ''' The scripted page, as the control's callers reach it: Browser.Document.InvokeScript(name, args).
    ''' </summary>
    Public ReadOnly Property Browser As SmartRoutesControl
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property Document As SmartRoutesControl
        Get
            Return Me
        End Get
    End Property

    Public Sub InvokeScript(scriptName As String, ParamArray args As Object())
        mBrowser.ExecuteScriptAsync(scriptName, args)
    End Sub

End Class
