' Provides a text grid cell whose behaviour follows a format code kept on a TextItem. ApplyFormats
' stores the item and, when the item has a code, sets the cell style from it and turns the cell
' value into a Double. ValueType, DefaultNewRowValue, IsValid and FormatName all then switch on
' that style code. ApplyStyles must run after ApplyFormats, because it reads the stored item to
' set the read-only state, and later EnabledChanged events refresh that state. The cell hosts
' TextEditControl as its editor, and shared helpers convert between format codes and their display
' names.
Imports Microsoft.InteropFormTools
Imports MiroRiaAPI

Public Class TextItem : Inherits ItemBase

    ''' <summary>
    ''' Kept in NamedValues under FORMATSTRING; a missing entry reads as an empty string, which the
    ''' cell treats as no format.
    ''' </summary>
    Public Property FormatString As String
        Get
            Return If(NamedValues("FORMATSTRING"), String.Empty)
        End Get
        Set(value As String)
            NamedValues("FORMATSTRING") = value
        End Set
    End Property

    Public Sub New(ParentProject As Project,
                   Id As Guid,
                   ParentId As Guid,
                   ILabel As String,
                   IValue As String,
                   ISort As Integer,
                   IEnabled As PreReqEvalResult,
                   IReqOr As Boolean,
                   IExtraInfo As String,
                   DL As PJDAL)
        MyBase.New(ParentProject, Id, ParentId, ItemType.TextItem, ILabel, IValue, ISort, IEnabled, IReqOr, IExtraInfo, DL)
    End Sub

    ''' <summary>
    ''' Builds a new TextItem from this item's constructor fields, keeping the same Id and ParentId.
    ''' </summary>
    Public Overrides Function Clone() As ItemBase
        Return New TextItem(MyBase.ParentProject, Id, ParentId, ILabel, IValue, ISort, IEnabled, IReqOr, IExtraInfo, DL)
    End Function

End Class

Public Class TextCell : Inherits DataGridViewTextBoxCell : Implements IPJCellInterface

    ''' <summary>
    ''' Set by ApplyFormats. WithEvents lets OnEnabledChanged react to this item's EnabledChanged
    ''' events, and assigning a new item moves the subscription to it.
    ''' </summary>
    Private WithEvents MyItem As ItemBase

    Public Sub New()

        MyItem = Nothing

    End Sub

    Protected Overrides Sub OnEnter(rowIndex As Integer, throughMouseClick As Boolean)

        MyBase.OnEnter(rowIndex, throughMouseClick)

    End Sub

    ''' <summary>
    ''' Turns on text wrapping and updates the read-only state from the item stored by ApplyFormats,
    ''' so ApplyFormats must be called first; the item parameter itself is not read.
    ''' </summary>
    Public Sub ApplyStyles(item As ItemBase) Implements IPJCellInterface.ApplyStyles

        Style.WrapMode = DataGridViewTriState.True
        UIHelper.OnEnabledChanged(MyItem, AddressOf OnEnabledChanged)
    End Sub

    ''' <summary>
    ''' Example: with format C and value "12.5", the cell holds 12.5 and shows it as currency, while
    ''' a non-numeric value such as "abc" becomes 0. An empty value stays empty, and a null item or
    ''' a non-TextItem leaves the style unchanged, though the item is still stored.
    ''' </summary>
    Public Sub ApplyFormats(item As ItemBase) Implements IPJCellInterface.ApplyFormats

        MyItem = item

        If item IsNot Nothing Then
            If TypeOf (item) Is TextItem Then
                Dim tI As TextItem = DirectCast(item, TextItem)
                If Not String.IsNullOrEmpty(tI.FormatString) Then
                    Style.Format = tI.FormatString
                    If Not String.IsNullOrEmpty(Value) Then
                        If IsNumeric(Value) Then
                            Value = Convert.ToDouble(Value)
                        Else
                            Value = Convert.ToDouble(0)
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub OnEnabledChanged(enabled As PreReqEvalResult) Handles MyItem.EnabledChanged
        ' Indeterminate counts as enabled here, so only PRFalse can make the cell read-only
        ' outside design mode.
        Me.ReadOnly = UIHelper.CellIsReadOnly(MyItem, enabled <> PreReqEvalResult.PRFalse, DataGridView)
    End Sub

    Protected Overrides Function SetValue(rowIndex As Integer, value As Object) As Boolean Implements IPJCellInterface.SetValue
        Return MyBase.SetValue(rowIndex, value)
    End Function

    ''' <summary>
    ''' An empty edit is always valid. For C and R the text must be numeric; for P a % sign is
    ''' removed first, so "45%" passes. Any other format accepts any text.
    ''' </summary>
    Public Function IsValid() As Boolean
        Dim RV As Boolean

        If String.IsNullOrEmpty(EditedFormattedValue) Then
            RV = True
        Else
            Select Case Style.Format
                Case "C"
                    RV = IsNumeric(EditedFormattedValue)
                Case "R"
                    RV = IsNumeric(EditedFormattedValue)
                Case "P"
                    RV = IsNumeric(EditedFormattedValue.ToString.Replace("%", String.Empty))
                Case Else
                    RV = True
            End Select
        End If

        Return RV
    End Function

    ''' <summary>
    ''' Makes the grid host a TextEditControl while this cell is being edited.
    ''' </summary>
    Public Overrides ReadOnly Property EditType As System.Type
        Get
            Return GetType(TextEditControl)
        End Get
    End Property

    ''' <summary>
    ''' Numeric formats use Double values so that the style's format code applies to them; general
    ''' text stays a String.
    ''' </summary>
    Public Overrides ReadOnly Property ValueType As System.Type
        Get
            Select Case Style.Format
                Case "C"
                    Return GetType(Double)
                Case "R"
                    Return GetType(Double)
                Case "P"
                    Return GetType(Double)
                Case Else
                    Return GetType(String)
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Uses the same mapping as FormatStringToFormatDisplayString, applied to the current style
    ''' code.
    ''' </summary>
    Public Function FormatName() As String
        Select Case Style.Format
            Case "C"
                Return "Currency"
            Case "R"
                Return "Number"
            Case "P"
                Return "Percent"
            Case Else
                Return "General Text"
        End Select
    End Function

    ''' <summary>
    ''' Numeric formats start new rows at 0.0, which TextEditControl may copy into an empty editor.
    ''' </summary>
    Public Overrides ReadOnly Property DefaultNewRowValue As Object
        Get
            Select Case Style.Format
                Case "C"
                    Return 0.0R
                Case "R"
                    Return 0.0R
                Case "P"
                    Return 0.0R
                Case Else
                    Return String.Empty
            End Select
        End Get
    End Property

    ''' <summary>
    ''' General Text and any unknown name map to Nothing, meaning no format;
    ''' FormatStringToFormatDisplayString maps Nothing back to General Text, so each name survives a
    ''' round trip.
    ''' </summary>
    Public Shared Function FormatDisplayStringToFormatString(displayString As String) As String
        Select Case displayString
            Case FormatDisplayString.CURRENCY
                Return FormatString.CURRENCY
            Case FormatDisplayString.NUMBER
                Return FormatString.NUMBER
            Case FormatDisplayString.PERCENT
                Return FormatString.PERCENT
            Case Else
                Return Nothing
        End Select
    End Function

    Public Shared Function FormatStringToFormatDisplayString(fmtString As String) As String
        Select Case fmtString
            Case FormatString.CURRENCY
                Return FormatDisplayString.CURRENCY
            Case FormatString.NUMBER
                Return FormatDisplayString.NUMBER
            Case FormatString.PERCENT
                Return FormatDisplayString.PERCENT
            Case Else
                Return FormatDisplayString.GENERAL
        End Select
    End Function

    ''' <summary>
    ''' Lists the names with General Text first; every name except General Text converts back to a
    ''' code.
    ''' </summary>
    Public Shared Function FormatDisplayStringArray() As String()
        Return {FormatDisplayString.GENERAL,
                FormatDisplayString.NUMBER,
                FormatDisplayString.CURRENCY,
                FormatDisplayString.PERCENT}
    End Function

End Class

Public Class TextEditControl : Inherits DataGridViewTextBoxEditingControl

    Private valueIsChanged As Boolean = False

    ''' <summary>
    ''' Enter is treated as Tab, so confirming an edit moves to the next cell instead of the row
    ''' below.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(keyData As System.Windows.Forms.Keys) As Boolean
        If keyData = Keys.Enter Then keyData = Keys.Tab
        Return MyBase.ProcessDialogKey(keyData)
    End Function

    Protected Overrides Sub OnEnter(e As EventArgs)
        MyBase.OnEnter(e)

        ' Only an empty cell is pre-filled: when the editor text is also empty, it gets the cell's
        ' DefaultNewRowValue, for example "0" for a number cell. Any exception while reading that
        ' value is ignored, and the text stays as it was.
        If String.IsNullOrEmpty(EditingControlDataGridView.CurrentCell.Value) Then
            Try
                If String.IsNullOrEmpty(Me.Text) Then Me.Text = EditingControlDataGridView.CurrentCell.DefaultNewRowValue.ToString
            Catch
            End Try
        End If
    End Sub

    Public Overrides Property Text As String
        Get
            Return MyBase.Text
        End Get
        Set(value As System.String)
            MyBase.Text = value
        End Set
    End Property

End Class
