' Stand-in for the database mover web service (SSMover client.asmx, SOAP namespace http://SSMover.net/) that 008's
' ObraVanInfo reaches through the setting ObraVan_SSMoverClient_Client. Listens on http://127.0.0.1:<port>/ and
' answers the calls ObraVanInfo makes:
'   CheckDbName(dbid, callerId, targetDbName)  the approved name: letters, digits and _ only, with a _2, _3 … suffix
'                                              when another database (dbid) holds the name; it is reserved for dbid
'   IsUploadReady(dbid, callerId, targetDbName, ntVersion, dbVersion)  "True" when the name is reserved for dbid
'   UploadDataTable(dbid, callerId, targetDbName, resetTable, ntVersion, dbVersion, dt)  keeps the table as
'                                              <folder>/<targetDbName>/<table>.xml (rows added, or replaced when
'                                              resetTable) and reports "<table>: n rows received, m rows held"
' Usage: mono SSMover.exe <port> <folder>
Imports System.IO
Imports System.Net
Imports System.Text

Module Program

    Private ReadOnly Ns As XNamespace = "http://SSMover.net/"
    Private ReadOnly SoapNs As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
    Private mFolder As String
    Private ReadOnly mLock As New Object
    Private mOp As XElement

    Sub Main(ByVal args As String())
        mFolder = Path.GetFullPath(args(1))
        Directory.CreateDirectory(mFolder)
        Dim listener As New HttpListener
        listener.Prefixes.Add(String.Format("http://127.0.0.1:{0}/", args(0)))
        listener.Start()
        Console.WriteLine("Mover stand-in on 127.0.0.1:{0}, databases in {1}", args(0), mFolder)
        Do
            Dim ctx As HttpListenerContext = listener.GetContext()
            Threading.ThreadPool.QueueUserWorkItem(Sub() Serve(ctx))
        Loop
    End Sub

    Private Sub Serve(ByVal ctx As HttpListenerContext)
        Dim status As Integer = 200
        Dim reply As XElement
        Try
            Dim op As XElement = XDocument.Load(ctx.Request.InputStream).Root.Element(SoapNs + "Body").Elements().First()
            Dim arg As Func(Of String, String) = Function(n) CStr(op.Element(Ns + n))
            mOp = op
            Dim result As String
            SyncLock mLock
                result = Answer(op.Name.LocalName, arg)
            End SyncLock
            Console.WriteLine("{0} -> {1}", op.Name.LocalName, result)
            reply = New XElement(Ns + (op.Name.LocalName & "Response"), New XElement(Ns + (op.Name.LocalName & "Result"), result))
        Catch ex As Exception
            status = 500
            reply = New XElement(SoapNs + "Fault", New XElement("faultcode", "soap:Server"), New XElement("faultstring", ex.Message))
        End Try
        Dim env As New XElement(SoapNs + "Envelope", New XAttribute(XNamespace.Xmlns + "soap", SoapNs), New XElement(SoapNs + "Body", reply))
        Dim bytes As Byte() = New UTF8Encoding(False).GetBytes("<?xml version=""1.0"" encoding=""utf-8""?>" & env.ToString(SaveOptions.DisableFormatting))
        ctx.Response.StatusCode = status
        ctx.Response.ContentType = "text/xml; charset=utf-8"
        ctx.Response.ContentLength64 = bytes.Length
        ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
        ctx.Response.Close()
    End Sub

    Private Function Answer(ByVal op As String, ByVal arg As Func(Of String, String)) As String
        Dim dbid As Guid = Guid.Parse(arg("dbid"))
        Dim owner As Func(Of String, String) = Function(n) If(File.Exists(Path.Combine(mFolder, n, "owner")), File.ReadAllText(Path.Combine(mFolder, n, "owner")), Nothing)
        Select Case op
            Case "CheckDbName"
                Dim name As String = New String(If(arg("targetDbName"), "").Where(Function(c) Char.IsLetterOrDigit(c) OrElse c = "_"c).ToArray())
                If name.Length = 0 Then Throw New Exception("The database name is empty.")
                Dim approved As String = name
                Dim n As Integer = 1
                While owner(approved) IsNot Nothing AndAlso owner(approved) <> dbid.ToString()
                    n += 1
                    approved = name & "_" & n
                End While
                Directory.CreateDirectory(Path.Combine(mFolder, approved))
                File.WriteAllText(Path.Combine(mFolder, approved, "owner"), dbid.ToString())
                Return approved
            Case "IsUploadReady"
                Return (owner(arg("targetDbName")) = dbid.ToString()).ToString()
            Case "UploadDataTable"
                If owner(arg("targetDbName")) <> dbid.ToString() Then Throw New Exception("The database " & arg("targetDbName") & " is not reserved for this client.")
                Dim dt As New Data.DataTable
                Using r As Xml.XmlReader = mOp.Element(Ns + "dt").CreateReader()
                    r.MoveToContent()
                    CType(dt, Xml.Serialization.IXmlSerializable).ReadXml(r)
                End Using
                Dim file_ As String = Path.Combine(mFolder, arg("targetDbName"), dt.TableName & ".xml")
                Dim held As New Data.DataTable(dt.TableName)
                If Not Xml.XmlConvert.ToBoolean(arg("resetTable")) AndAlso File.Exists(file_) Then held.ReadXml(file_)
                held.Merge(dt)
                held.WriteXml(file_, Data.XmlWriteMode.WriteSchema)
                Return String.Format("{0}: {1} rows received, {2} rows held", dt.TableName, dt.Rows.Count, held.Rows.Count)
        End Select
        Throw New Exception("Unknown operation " & op)
    End Function

    Private Function JsonString(ByVal s As String) As String
        Dim sb As New StringBuilder("""")
        For Each c As Char In s
            Select Case c
                Case """"c, "\"c : sb.Append("\"c).Append(c)
                Case Is < " "c : sb.AppendFormat("\u{0:x4}", AscW(c))
                Case Else : sb.Append(c)
            End Select
        Next
        Return sb.Append("""").ToString()
    End Function

End Module
