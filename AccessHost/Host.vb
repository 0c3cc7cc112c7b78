Imports System.Linq.Expressions
Imports System.Reflection

''' <summary>
''' The example host: it does the Access front end's part and no more. It creates a class by its ProgId
''' (or full name) as Access's CreateObject does, sets properties and calls members in the order given,
''' prints each result and every event the object raises, and shows the object in a window when it is
''' a Control. For what Access hands in itself it passes its own window handle (@hwnd) and objects of a
''' class it names (new Some.Class(args)).
'''
''' Usage: AccessHost ProgId [step] ...
'''   Prop=expr        set a property          $v=expr     keep a result
'''   expr             evaluate and print      wait:ms     let events and timers run
'''   shot:file.png    picture of the window   run         leave the window open until closed
'''   dialog:ms:file.png  activate the window the next step opens modally, picture and close it after ms
'''   answer:Button    from then on, answer each message box with that button (OK, Yes, No, ...) and print it
''' expr: 12  1.5  "text"  #2026-12-14#  true  false  nothing  @hwnd  $v  $me
'''       Member(args).Member ...  on the object (or $v.Member ...)   new Class.Name(args)
''' </summary>
Public Module Host

    Private ReadOnly Vars As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    Private Window As Form
    ''' <summary>The button that answers each message box (step answer:OK), as the user at the screen would.</summary>
    Private Answer As String
    Private ReadOnly Answerer As New Timer With {.Interval = 100}

    Public Function Main(args As String()) As Integer
        If args.Length = 0 Then
            Console.WriteLine("usage: AccessHost ProgId [Prop=expr | $v=expr | expr | wait:ms | shot:file.png | dialog:ms:file.png | answer:Button | run] ...")
            Return 2
        End If
        ' Under Mono, a synchronous WCF call (the route optimiser's) made on a thread that holds the WinForms
        ' synchronization context at times waits for a callback queued to that same thread, and never returns:
        ' this thread takes no such context.
        WindowsFormsSynchronizationContext.AutoInstall = False
        Try
            Window = New Form With {.Text = args(0), .Width = 1024, .Height = 720}
            Dim obj As Object = Create(args(0), New Object() {})
            Vars("me") = obj
            Console.WriteLine("created " & obj.GetType().FullName)
            If TypeOf obj Is Form Then
                DirectCast(obj, Form).Show()
                Pump(200)
            ElseIf TypeOf obj Is Control Then
                Dim c = DirectCast(obj, Control)
                c.Dock = DockStyle.Fill
                Window.Controls.Add(c)
                Window.Show()
                Pump(200)
            End If
            For Each stepText In args.Skip(1)
                Console.WriteLine("> " & stepText)
                Try
                    RunStep(stepText)
                Catch ex As Exception
                    Dim inner = If(TypeOf ex Is TargetInvocationException AndAlso ex.InnerException IsNot Nothing, ex.InnerException, ex)
                    Console.WriteLine("error: " & inner.GetType().Name & ": " & inner.Message)
                    Return 1
                End Try
            Next
            Return 0
        Catch ex As Exception
            Console.WriteLine("error: " & ex.ToString())
            Return 1
        Finally
            Console.Out.Flush()
        End Try
    End Function

    Private Sub RunStep(s As String)
        If s.StartsWith("wait:") Then
            Pump(CInt(s.Substring(5)))
        ElseIf s.StartsWith("shot:") Then
            If Not Window.Visible Then Window.Show()
            Pump(300)
            Shot(Window.Bounds, s.Substring(5))
        ElseIf s.StartsWith("dialog:") Then
            ' The window the next step opens modally (a form, a message box) is activated when it opens, as a window
            ' manager would (Xvfb has none), then pictured and closed after ms, as the user would close it, so that
            ' the step returns.
            Dim parts = s.Substring(7).Split({":"c}, 2)
            Dim opened As Date? = Nothing
            Dim t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   Dim f = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(x) x.Modal AndAlso x.Visible)
                                   If f Is Nothing Then Return
                                   If opened Is Nothing Then
                                       opened = Date.Now
                                       f.WindowTarget.OnMessage(Message.Create(f.Handle, &H6, New IntPtr(1), IntPtr.Zero)) ' WM_ACTIVATE
                                   ElseIf (Date.Now - opened.Value).TotalMilliseconds >= CInt(parts(0)) Then
                                       t.Stop()
                                       If parts.Length > 1 Then Shot(f.Bounds, parts(1))
                                       Console.WriteLine("closing " & f.Text)
                                       f.Close()
                                   End If
                               End Sub
            t.Start()
        ElseIf s.StartsWith("answer:") Then
            Answer = s.Substring(7)
            RemoveHandler Answerer.Tick, AddressOf AnswerBoxes
            AddHandler Answerer.Tick, AddressOf AnswerBoxes
            Answerer.Start()
        ElseIf s = "run" Then
            If Not Window.Visible Then Window.Show()
            Application.Run(Window)
        Else
            Dim p As New Parser(s)
            If s.StartsWith("$") AndAlso p.TryAssignVariable() Then Return
            Dim result = p.Statement()
            If Not p.IsAssignment Then Console.WriteLine("= " & Describe(result))
        End If
    End Sub

    ''' <summary>Presses the answer button of each message box that is up (the timer ticks in the box's modal loop).</summary>
    Private Sub AnswerBoxes(sender As Object, e As EventArgs)
        For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.GetType().Name = "MessageBoxForm").ToList()
            Dim b = f.Controls.OfType(Of Button)().FirstOrDefault(Function(x) x.Text.Replace("&", "").Equals(Answer, StringComparison.OrdinalIgnoreCase))
            If b Is Nothing Then Continue For
            Dim text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(f)
            Console.WriteLine("box """ & f.Text & """: " & CStr(text).Trim() & " -> " & Answer)
            b.PerformClick()
        Next
    End Sub

    ''' <summary>Saves a picture of an area of the screen (Mono's DrawToBitmap paints a window without its controls).</summary>
    Private Sub Shot(area As Drawing.Rectangle, file As String)
        area.Intersect(Screen.PrimaryScreen.Bounds) ' X refuses to read outside the screen
        Using bmp As New Drawing.Bitmap(area.Width, area.Height)
            Using g = Drawing.Graphics.FromImage(bmp)
                g.CopyFromScreen(area.Location, Drawing.Point.Empty, bmp.Size)
            End Using
            bmp.Save(file, Drawing.Imaging.ImageFormat.Png)
        End Using
        Console.WriteLine("saved " & file)
    End Sub

    Public Sub Pump(ms As Integer)
        Dim until = DateTime.Now.AddMilliseconds(ms)
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop While DateTime.Now < until
    End Sub

    ''' <summary>CreateObject as Access calls it; where COM has no such class, the class of the program's
    ''' assemblies whose ProgId attribute is the name, or whose full name it is when it has no ProgId.</summary>
    Public Function Create(name As String, args As Object()) As Object
        Dim t = FindType(name)
        Dim obj As Object
        If t Is Nothing Then
            obj = CreateObject(name)
        Else
            ' The constructor whose parameters take the arguments, as VB's New converts them (a number to an enum).
            Dim ctor = t.GetConstructors().FirstOrDefault(Function(c) c.GetParameters().Length = args.Length AndAlso
                c.GetParameters().Zip(args, Function(p, a) a Is Nothing OrElse p.ParameterType.IsInstanceOfType(a) OrElse
                    p.ParameterType.IsEnum OrElse TypeOf a Is IConvertible).All(Function(ok) ok))
            If ctor Is Nothing Then Throw New MissingMethodException(t.FullName, "New")
            obj = ctor.Invoke(ctor.GetParameters().Zip(args, Function(p, a) If(a Is Nothing OrElse p.ParameterType.IsInstanceOfType(a), a,
                CompilerServices.Conversions.ChangeType(a, p.ParameterType))).ToArray())
        End If
        WatchEvents(obj)
        Return obj
    End Function

    Private Function FindType(name As String) As Type
        For Each f In IO.Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.dll")
            Try
                Assembly.LoadFrom(f)
            Catch
            End Try
        Next
        Dim byName As Type = Nothing
        For Each a In AppDomain.CurrentDomain.GetAssemblies()
            Dim types As Type()
            Try
                types = a.GetTypes()
            Catch ex As ReflectionTypeLoadException
                types = ex.Types.Where(Function(x) x IsNot Nothing).ToArray()
            End Try
            For Each t In types
                Dim progId = t.GetCustomAttributes(GetType(Runtime.InteropServices.ProgIdAttribute), False)
                If progId.Length > 0 Then
                    If String.Equals(DirectCast(progId(0), Runtime.InteropServices.ProgIdAttribute).Value, name, StringComparison.OrdinalIgnoreCase) Then Return t
                ElseIf byName Is Nothing AndAlso String.Equals(t.FullName, name, StringComparison.OrdinalIgnoreCase) Then
                    byName = t
                End If
            Next
        Next
        Return byName
    End Function

    ''' <summary>Prints every event the object raises, with its arguments.</summary>
    Private Sub WatchEvents(obj As Object)
        If obj Is Nothing Then Return
        Dim report = GetType(Host).GetMethod(NameOf(OnEvent), BindingFlags.Static Or BindingFlags.NonPublic)
        For Each ev In obj.GetType().GetEvents()
            Try
                Dim invoke = ev.EventHandlerType.GetMethod("Invoke")
                Dim ps = invoke.GetParameters().Select(Function(p) Expression.Parameter(p.ParameterType, p.Name)).ToArray()
                Dim body As Expression = Expression.Call(report, Expression.Constant(ev.Name),
                    Expression.NewArrayInit(GetType(Object), ps.Select(Function(p) DirectCast(Expression.Convert(p, GetType(Object)), Expression))))
                If invoke.ReturnType IsNot GetType(Void) Then body = Expression.Block(body, Expression.Default(invoke.ReturnType))
                ev.AddEventHandler(obj, Expression.Lambda(ev.EventHandlerType, body, ps).Compile())
            Catch ex As Exception
                ' An event whose handler can't be made here is not watched.
            End Try
        Next
    End Sub

    Private Sub OnEvent(name As String, args As Object())
        Console.WriteLine("event " & name & "(" & String.Join(", ", args.Select(Function(a) Describe(a, True))) & ")")
    End Sub

    ''' <summary>A value as printed: plain values as they are, objects with their public properties.</summary>
    Public Function Describe(v As Object, Optional brief As Boolean = False) As String
        If v Is Nothing Then Return "Nothing"
        If TypeOf v Is String Then Return """" & CStr(v) & """"
        Dim t = v.GetType()
        If t.IsPrimitive OrElse t.IsEnum OrElse TypeOf v Is Decimal OrElse TypeOf v Is Date OrElse TypeOf v Is Guid OrElse TypeOf v Is DBNull Then Return v.ToString()
        If TypeOf v Is Collections.IEnumerable AndAlso Not TypeOf v Is Control Then
            Return "[" & String.Join(", ", DirectCast(v, Collections.IEnumerable).Cast(Of Object)().Take(50).Select(Function(x) Describe(x, True))) & "]"
        End If
        If brief AndAlso TypeOf v Is Control Then Return t.Name
        Dim props = t.GetProperties(BindingFlags.Public Or BindingFlags.Instance).
            Where(Function(p) p.CanRead AndAlso p.GetIndexParameters().Length = 0 AndAlso p.DeclaringType.Assembly Is t.Assembly)
        Dim parts As New List(Of String)
        For Each p In props
            Dim value As String
            Try
                Dim pv = p.GetValue(v, Nothing)
                value = If(pv Is Nothing OrElse pv.GetType().IsPrimitive OrElse TypeOf pv Is String OrElse TypeOf pv Is Date OrElse TypeOf pv Is Decimal OrElse TypeOf pv Is Guid OrElse pv.GetType().IsEnum, If(pv Is Nothing, "Nothing", If(TypeOf pv Is String, """" & CStr(pv) & """", pv.ToString())), pv.GetType().Name)
            Catch ex As Exception
                value = "(" & If(ex.InnerException, ex).GetType().Name & ")"
            End Try
            parts.Add(p.Name & "=" & value)
        Next
        Return t.Name & " {" & String.Join(", ", parts) & "}"
    End Function

    ''' <summary>Reads one step: literals, variables, member chains with arguments, new objects.</summary>
    Private Class Parser
        Private ReadOnly Text As String
        Private Pos As Integer
        Public IsAssignment As Boolean

        Public Sub New(s As String)
            Text = s
        End Sub

        Public Function TryAssignVariable() As Boolean
            Dim eq = Text.IndexOf("="c)
            If eq < 0 Then Return False
            Dim name = Text.Substring(1, eq - 1).Trim()
            If name.Length = 0 OrElse Not name.All(Function(c) Char.IsLetterOrDigit(c) OrElse c = "_"c) Then Return False
            Pos = eq + 1
            Dim v = Expr()
            Vars(name) = v
            Console.WriteLine("$" & name & " = " & Describe(v))
            Return True
        End Function

        ''' <summary>expr, or target=expr where target ends in a member.</summary>
        Public Function Statement() As Object
            Dim target As Object = Nothing, member As String = Nothing, margs As Object() = Nothing
            Dim v = Expr(target, member, margs)
            Skip()
            If Pos < Text.Length AndAlso Text(Pos) = "="c Then
                Pos += 1
                Dim value = Expr()
                If member Is Nothing Then Throw New ArgumentException("nothing to set in " & Text)
                Dim all = If(margs, New Object() {}).Concat({value}).ToArray()
                CompilerServices.NewLateBinding.LateSet(target, Nothing, member, all, Nothing, Nothing)
                IsAssignment = True
                Console.WriteLine(member & " set")
                Return Nothing
            End If
            If Pos < Text.Length Then Throw New ArgumentException("can't read """ & Text.Substring(Pos) & """")
            Return v
        End Function

        Public Function Expr() As Object
            Return Expr(Nothing, Nothing, Nothing)
        End Function

        ''' <summary>Evaluates a chain; for the last member it gives its object, name and arguments too, so
        ''' that a step can set it instead of reading it.</summary>
        Public Function Expr(ByRef lastTarget As Object, ByRef lastMember As String, ByRef lastArgs As Object()) As Object
            Skip()
            Dim current As Object
            Dim c = Peek()
            If c = """"c Then
                Return ReadString()
            ElseIf c = "#"c Then
                Dim e = Text.IndexOf("#"c, Pos + 1)
                Dim d = Date.Parse(Text.Substring(Pos + 1, e - Pos - 1), Globalization.CultureInfo.InvariantCulture)
                Pos = e + 1
                Return d
            ElseIf Char.IsDigit(c) OrElse c = "-"c Then
                Return ReadNumber()
            ElseIf c = "@"c Then
                Pos += 1
                Dim w = Ident()
                If Not w.Equals("hwnd", StringComparison.OrdinalIgnoreCase) Then Throw New ArgumentException("unknown @" & w)
                Return Window.Handle.ToInt32()
            ElseIf c = "$"c Then
                Pos += 1
                current = Vars(Ident())
            Else
                Dim word = Ident()
                Select Case word.ToLowerInvariant()
                    Case "true" : Return True
                    Case "false" : Return False
                    Case "nothing" : Return Nothing
                    Case "new"
                        Skip()
                        Dim typeName = DottedName()
                        Return Create(typeName, If(Peek() = "("c, Args(), New Object() {}))
                End Select
                current = Invoke(Vars("me"), word, lastTarget, lastMember, lastArgs)
            End If
            While Peek() = "."c
                Pos += 1
                current = Invoke(current, Ident(), lastTarget, lastMember, lastArgs)
            End While
            Return current
        End Function

        Private Function Invoke(target As Object, member As String, ByRef lastTarget As Object, ByRef lastMember As String, ByRef lastArgs As Object()) As Object
            Dim names As New List(Of String)
            Dim a = If(Peek() = "("c, Args(names), New Object() {})
            lastTarget = target : lastMember = member : lastArgs = a
            Skip()
            ' A member that is about to be set is not read.
            If Pos < Text.Length AndAlso Text(Pos) = "="c Then Return Nothing
            ' A $variable handed to a ByRef parameter gets the value the member leaves in it.
            Dim copyBack = names.Select(Function(n) n IsNot Nothing).ToArray()
            Dim result = CompilerServices.NewLateBinding.LateGet(target, Nothing, member, a, Nothing, Nothing, If(a.Length > 0, copyBack, Nothing))
            For i = 0 To a.Length - 1
                If names(i) IsNot Nothing Then Vars(names(i)) = a(i)
            Next
            Return result
        End Function

        Private Function Args(Optional names As List(Of String) = Nothing) As Object()
            If names Is Nothing Then names = New List(Of String)
            Dim list As New List(Of Object)
            Pos += 1
            Skip()
            If Peek() = ")"c Then
                Pos += 1
                Return list.ToArray()
            End If
            Do
                Skip()
                Dim m = System.Text.RegularExpressions.Regex.Match(Text.Substring(Pos), "^\$(\w+)\s*[,)]")
                names.Add(If(m.Success, m.Groups(1).Value, Nothing))
                list.Add(Expr())
                Skip()
                Dim c = Peek()
                Pos += 1
                If c = ")"c Then Exit Do
                If c <> ","c Then Throw New ArgumentException("expected , or ) in " & Text)
            Loop
            Return list.ToArray()
        End Function

        Private Function ReadString() As String
            Dim sb As New Text.StringBuilder()
            Pos += 1
            Do
                If Pos >= Text.Length Then Throw New ArgumentException("unclosed string in " & Text)
                If Text(Pos) = """"c Then
                    If Pos + 1 < Text.Length AndAlso Text(Pos + 1) = """"c Then
                        sb.Append(""""c)
                        Pos += 2
                        Continue Do
                    End If
                    Pos += 1
                    Exit Do
                End If
                sb.Append(Text(Pos))
                Pos += 1
            Loop
            Return sb.ToString()
        End Function

        Private Function ReadNumber() As Object
            Dim start = Pos
            Pos += 1
            While Pos < Text.Length AndAlso (Char.IsDigit(Text(Pos)) OrElse Text(Pos) = "."c)
                Pos += 1
            End While
            Dim s = Text.Substring(start, Pos - start)
            If s.Contains(".") Then Return Double.Parse(s, Globalization.CultureInfo.InvariantCulture)
            Dim l = Long.Parse(s, Globalization.CultureInfo.InvariantCulture)
            If l >= Integer.MinValue AndAlso l <= Integer.MaxValue Then Return CInt(l)
            Return l
        End Function

        Private Function Ident() As String
            Skip()
            Dim start = Pos
            While Pos < Text.Length AndAlso (Char.IsLetterOrDigit(Text(Pos)) OrElse Text(Pos) = "_"c)
                Pos += 1
            End While
            If Pos = start Then Throw New ArgumentException("expected a name at """ & Text.Substring(start) & """")
            Return Text.Substring(start, Pos - start)
        End Function

        Private Function DottedName() As String
            Dim name = Ident()
            While Peek() = "."c
                Pos += 1
                name &= "." & Ident()
            End While
            Return name
        End Function

        Private Function Peek() As Char
            Skip()
            Return If(Pos < Text.Length, Text(Pos), ChrW(0))
        End Function

        Private Sub Skip()
            While Pos < Text.Length AndAlso Char.IsWhiteSpace(Text(Pos))
                Pos += 1
            End While
        End Sub
    End Class

End Module
