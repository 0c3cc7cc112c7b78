' Stand-in for the CefSharp browser engine (CefSharp and CefSharp.WinForms), written from 008's callers
' (SmartRoutesControl, LifeSpanHandler): ChromiumWebBrowser, its life-span handler hooks, LoadHtml, ExecuteScriptAsync,
' the JavaScript object repository and FrameLoadEnd. There is no browser engine here: the control shows the text of the
' page it is given and the script calls made on it; a script call addressed to a bound object ("name.Method") is run
' against that .NET object, as the page's script would reach it.
Imports System.Drawing
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Namespace CefSharp

    Public Enum WindowOpenDisposition
        Unknown
        CurrentTab
        SingletonTab
        NewForegroundTab
        NewBackgroundTab
        NewPopup
        NewWindow
        SaveToDisk
        OffTheRecord
        IgnoreAction
    End Enum

    Public Interface IBrowser
    End Interface

    Public Interface IFrame
    End Interface

    Public Interface IPopupFeatures
    End Interface

    Public Interface IWindowInfo
    End Interface

    Public Interface IBrowserSettings
    End Interface

    Public Interface ILifeSpanHandler
        Sub OnAfterCreated(chromiumWebBrowser As IWebBrowser, browser As IBrowser)
        Sub OnBeforeClose(chromiumWebBrowser As IWebBrowser, browser As IBrowser)
        Function DoClose(chromiumWebBrowser As IWebBrowser, browser As IBrowser) As Boolean
        Function OnBeforePopup(chromiumWebBrowser As IWebBrowser, browser As IBrowser, frame As IFrame, targetUrl As String, targetFrameName As String, targetDisposition As WindowOpenDisposition, userGesture As Boolean, popupFeatures As IPopupFeatures, windowInfo As IWindowInfo, browserSettings As IBrowserSettings, ByRef noJavascriptAccess As Boolean, ByRef newBrowser As IWebBrowser) As Boolean
    End Interface

    Public Interface IJavascriptObjectRepository
        Sub Register(name As String, objectToBind As Object, Optional isAsync As Boolean = False)
    End Interface

    Public Class FrameLoadEndEventArgs
        Inherits EventArgs
        Public Sub New(url As String, httpStatusCode As Integer)
            Me.Url = url
            Me.HttpStatusCode = httpStatusCode
        End Sub
        Public ReadOnly Property Url As String
        Public ReadOnly Property HttpStatusCode As Integer
    End Class

    Public Interface IWebBrowser
        Event FrameLoadEnd As EventHandler(Of FrameLoadEndEventArgs)
        ReadOnly Property JavascriptObjectRepository As IJavascriptObjectRepository
        Property LifeSpanHandler As ILifeSpanHandler
        ReadOnly Property Address As String
        Function LoadHtml(html As String, url As String) As Boolean
        Sub ExecuteScriptAsync(script As String)
    End Interface

    ''' <summary>
    ''' The extension methods callers use on any browser: LoadHtml and ExecuteScriptAsync(methodName, args), which
    ''' writes the call as script text (strings quoted, numbers as they are).
    ''' </summary>
    Public Module WebBrowserExtensions

        <Extension()>
        Public Sub ExecuteScriptAsync(browser As IWebBrowser, methodName As String, ParamArray args As Object())
            Dim parts As New List(Of String)
            If args IsNot Nothing Then
                For Each a As Object In args
                    If a Is Nothing Then
                        parts.Add("null")
                    ElseIf TypeOf a Is String Then
                        parts.Add("'" & CStr(a).Replace("\", "\\").Replace("'", "\'") & "'")
                    ElseIf TypeOf a Is Boolean Then
                        parts.Add(CStr(a).ToLowerInvariant())
                    Else
                        parts.Add(Convert.ToString(a, Globalization.CultureInfo.InvariantCulture))
                    End If
                Next
            End If
            browser.ExecuteScriptAsync(String.Format("{0}({1});", methodName, String.Join(", ", parts)))
        End Sub

    End Module

End Namespace

Namespace CefSharp.WinForms

    Public Class ChromiumWebBrowser
        Inherits Control
        Implements IWebBrowser, IJavascriptObjectRepository

        Private ReadOnly mBound As New Dictionary(Of String, Object)(StringComparer.Ordinal)
        Private ReadOnly mScriptLog As New List(Of String)
        Private mPageText As String = String.Empty
        Private mAddress As String
        Private mCreated As Boolean

        Public Event FrameLoadEnd As EventHandler(Of FrameLoadEndEventArgs) Implements IWebBrowser.FrameLoadEnd

        Public Sub New(address As String)
            mAddress = address
            BackColor = Color.White
            DoubleBuffered = True
        End Sub

        Public Property LifeSpanHandler As ILifeSpanHandler Implements IWebBrowser.LifeSpanHandler

        Public ReadOnly Property JavascriptObjectRepository As IJavascriptObjectRepository Implements IWebBrowser.JavascriptObjectRepository
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Address As String Implements IWebBrowser.Address
            Get
                Return mAddress
            End Get
        End Property

        ''' <summary>What the control shows: the page's text and the script calls run on it.</summary>
        Public ReadOnly Property ShownText As String
            Get
                Return mPageText & vbCrLf & String.Join(vbCrLf, mScriptLog)
            End Get
        End Property

        Private Sub Register(name As String, objectToBind As Object, Optional isAsync As Boolean = False) Implements IJavascriptObjectRepository.Register
            mBound(name) = objectToBind
        End Sub

        Protected Overrides Sub OnHandleCreated(e As EventArgs)
            MyBase.OnHandleCreated(e)
            If Not mCreated Then
                mCreated = True
                If LifeSpanHandler IsNot Nothing Then LifeSpanHandler.OnAfterCreated(Me, Nothing)
            End If
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing AndAlso mCreated AndAlso LifeSpanHandler IsNot Nothing Then
                If Not LifeSpanHandler.DoClose(Me, Nothing) Then LifeSpanHandler.OnBeforeClose(Me, Nothing)
            End If
            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>
        ''' Takes the page as the current document: its text (without markup, style and script) is shown, and
        ''' FrameLoadEnd is raised once the control's messages run (at once when it has no window yet).
        ''' </summary>
        Public Function LoadHtml(html As String, url As String) As Boolean Implements IWebBrowser.LoadHtml
            mAddress = url
            Dim text As String = Regex.Replace(If(html, String.Empty), "<(script|style)[^>]*>.*?</\1>", " ", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            text = Regex.Replace(text, "<[^>]+>", " ")
            mPageText = Regex.Replace(Net.WebUtility.HtmlDecode(text), "\s+", " ").Trim()
            mScriptLog.Clear()
            Invalidate()
            If IsHandleCreated Then
                BeginInvoke(New Action(Sub() RaiseEvent FrameLoadEnd(Me, New FrameLoadEndEventArgs(url, 200))))
            Else
                RaiseEvent FrameLoadEnd(Me, New FrameLoadEndEventArgs(url, 200))
            End If
            Return True
        End Function

        ''' <summary>
        ''' A call "name.Method(args)" on a bound object runs that object's method with the literal arguments; any other
        ''' script is kept and shown.
        ''' </summary>
        Public Sub ExecuteScriptAsync(script As String) Implements IWebBrowser.ExecuteScriptAsync
            ' shown in full, each element of a JSON array argument (a map's stops, say) on a line of its own
            mScriptLog.Add(Regex.Replace(script, "\},\s*\{", "}," & vbCrLf & "    {"))
            Invalidate()
            Dim m As Match = Regex.Match(script, "^\s*(\w+)\.(\w+)\((.*)\)\s*;?\s*$", RegexOptions.Singleline)
            If m.Success AndAlso mBound.ContainsKey(m.Groups(1).Value) Then
                Dim target As Object = mBound(m.Groups(1).Value)
                Dim args As New List(Of Object)
                For Each a As Match In Regex.Matches(m.Groups(3).Value, "'((?:[^'\\]|\\.)*)'|(-?\d+(?:\.\d+)?)|(true|false|null)")
                    If a.Groups(1).Success Then
                        args.Add(Regex.Unescape(a.Groups(1).Value))
                    ElseIf a.Groups(2).Success Then
                        args.Add(Double.Parse(a.Groups(2).Value, Globalization.CultureInfo.InvariantCulture))
                    ElseIf a.Groups(3).Value = "null" Then
                        args.Add(Nothing)
                    Else
                        args.Add(a.Groups(3).Value = "true")
                    End If
                Next
                Dim method As MethodInfo = target.GetType().GetMethods().FirstOrDefault(Function(x) String.Equals(x.Name, m.Groups(2).Value, StringComparison.OrdinalIgnoreCase) AndAlso x.GetParameters().Length = args.Count)
                If method IsNot Nothing Then
                    Dim ps As ParameterInfo() = method.GetParameters()
                    method.Invoke(target, args.Select(Function(v, i) If(v Is Nothing, Nothing, Convert.ChangeType(v, ps(i).ParameterType, Globalization.CultureInfo.InvariantCulture))).ToArray())
                End If
            End If
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            TextRenderer.DrawText(e.Graphics, ShownText, Font, ClientRectangle, ForeColor, TextFormatFlags.WordBreak Or TextFormatFlags.Left Or TextFormatFlags.Top)
        End Sub

    End Class

End Namespace
