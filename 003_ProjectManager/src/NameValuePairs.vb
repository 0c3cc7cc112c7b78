Option Explicit On

Imports System

''' <summary>
''' Names are trimmed and uppercased on every get and set, so " isActive" and "ISACTIVE" refer
''' to the same value.
''' </summary>
Public Class NameValuePairs

    ' The set of name/value pairs
    Private Pairs As Generic.Dictionary(Of String, String) = Nothing

    ' When persisted via a conventional database, this string is the persisted form of the name value pairs.
    Public Property StorageString() As String
        Get
            If (Pairs Is Nothing) Then Return Nothing
            ' An empty or absent dictionary serializes to Nothing, and the setter never keeps
            ' an empty dictionary.
            If (Pairs.Count <= 0) Then Return Nothing

            Dim sb = New Text.StringBuilder
            For Each entry In Pairs
                If (sb.Length > 0) Then sb.Append(RecordDelimiter)
                sb.Append(entry.Key + FieldDelimiter + entry.Value)
            Next

            Return sb.ToString
        End Get
        Set(value As String)
            ' Note associated variables RecordDelimiter and FieldDelimiter

            ' Set the persisted form.  This instantiates the Name Value pairs
            If (value Is Nothing) OrElse (value.Length <= 0) Then
                Pairs = Nothing
            Else
                Pairs = New Generic.Dictionary(Of String, String)

                ' Each record must split into exactly two fields. Records with any other count
                ' are dropped without error.
                Dim records() = value.Split(RecordDelimiter, StringSplitOptions.None)
                For Each rec In records
                    Dim p = rec.Split(FieldDelimiter, StringSplitOptions.None)
                    If (p.Length = 2) Then
                        ' Names parsed here are not normalized, so NamedValue finds them only
                        ' if they were stored trimmed and uppercase. A repeated name makes Add
                        ' throw ArgumentException.
                        Pairs.Add(p(0), p(1))
                    End If
                Next

                If (Pairs.Count <= 0) Then
                    Pairs = Nothing
                End If
            End If
        End Set
    End Property
    ' Common delimiters.
    Public Shared ReadOnly SAFE_DELIMITER() As Char = New Char() {ChrW(&HFFF0)}
    Private Shared ReadOnly RecordDelimiter() As Char = New Char() {ChrW(&H241)}
    Private Shared ReadOnly FieldDelimiter() As Char = New Char() {ChrW(&HFFFE)}


    ' Get/Set a named value
    Default Public Property NamedValue(ByVal valueName As String) As String
        Get
            ' Normalize name
            If (valueName Is Nothing) Then Throw New ArgumentNullException("valueName")
            Dim vName = valueName.Trim.ToUpper
            If (vName.Length <= 0) Then Throw New ArgumentOutOfRangeException("valueName")

            ' Lookup and return the value
            If (Pairs Is Nothing) Then Return Nothing
            If (Not Pairs.ContainsKey(vName)) Then Return Nothing
            Return Pairs(vName)
        End Get
        Set(value As String)
            ' Normalize name
            If (valueName Is Nothing) Then Throw New ArgumentNullException("valueName")
            Dim vName = valueName.Trim.ToUpper
            If (vName.Length <= 0) Then Throw New ArgumentOutOfRangeException("valueName")

            ' Set or clear the value
            If (value Is Nothing) Then
                ' A cleared value
                If (Pairs IsNot Nothing) Then
                    If (Pairs.ContainsKey(vName)) Then
                        Pairs.Remove(vName)
                    End If

                    ' Removing the last pair resets Pairs to Nothing, so StorageString returns
                    ' Nothing again.
                    If (Pairs.Count <= 0) Then Pairs = Nothing
                End If
            Else
                ' A set value
                If (Pairs Is Nothing) Then Pairs = New Generic.Dictionary(Of String, String)
                Pairs(vName) = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nothing or an empty string leaves the collection empty, with Pairs Nothing.
    ''' </summary>
    Public Sub New(ByVal storageString As String)
        ' Construct from the persisted form (Note associated variables RecordDelimiter and FieldDelimiter)
        If (storageString IsNot Nothing) AndAlso (storageString.Length > 0) Then
            Me.StorageString = storageString
        End If
    End Sub

End Class
