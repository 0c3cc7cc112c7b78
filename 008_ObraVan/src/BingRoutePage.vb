' Builds an HTML page from three resources embedded in the assembly: HTML, CSS and script. The
' CSS, the script and MyBing.BingKey are spliced into placeholder comments, and two bitmap
' resources are embedded as base64 data URIs. The finished text is built once and stored in a
' shared field, so every instance's PageContent returns the same string.
Imports System.Drawing
Imports System.IO
Imports System.Reflection

Public Class BingRoutePage
    Private Shared mStaticText As String = Nothing
    Private Shared Converter As ImageConverter = Nothing
    Private Shared ReadOnly Property StaticText As String
        Get
            If mStaticText Is Nothing Then
                Dim asm As Assembly = Assembly.GetExecutingAssembly()
                ' GetManifestResourceStream returns Nothing for a name it does not find, and the
                ' StreamReader built from it would then throw.
                Dim sResource As Stream = asm.GetManifestResourceStream("ObraVan.BingRoutePage.html")
                Dim sCSS As Stream = asm.GetManifestResourceStream("ObraVan.BingRoutePage.css")
                Dim sJS As Stream = asm.GetManifestResourceStream("ObraVan.BingRoutePage.js")

                Dim sReader As StreamReader = New StreamReader(sResource)
                Dim sText As String = sReader.ReadToEnd()
                sReader.Dispose()

                Dim sCSSReader As StreamReader = New StreamReader(sCSS)
                Dim sCSSText As String = sCSSReader.ReadToEnd()
                sCSSReader.Dispose()

                Dim sJSReader As StreamReader = New StreamReader(sJS)
                Dim sJSText As String = sJSReader.ReadToEnd()
                sJSReader.Dispose()

                ' mStaticText must be assigned before the image insertions below, because
                ' InsertRawImage edits that field in place.
                mStaticText = sText.Replace("/*css*/", sCSSText).Replace("/*jscript*/", sJSText).Replace("/*bingkey*/", MyBing.BingKey)
                InsertRawImage(My.Resources.right_arrow, "/*right_arrow*/")
                InsertRawImage(My.Resources.left_arrow, "/*left_arrow*/")
            End If
            Return mStaticText
        End Get
    End Property
    Private Shared Sub InsertRawImage(bmp As Bitmap, strToReplace As String)
        If Converter Is Nothing Then Converter = New ImageConverter()
        ' The bytes come from ImageConverter, and the prefix on the next line labels them as PNG.
        Dim strBase64 As String = Convert.ToBase64String(Converter.ConvertTo(bmp, GetType(Byte())))
        Dim strImage As String = String.Format("data:image/png;base64,{0}", strBase64)
        ' String.Replace changes every occurrence, so a placeholder used more than once in the
        ' template gets the image at each spot.
        mStaticText = mStaticText.Replace(strToReplace, strImage)
    End Sub
    ReadOnly Property PageContent As String
        Get
            Return StaticText
        End Get
    End Property
End Class
