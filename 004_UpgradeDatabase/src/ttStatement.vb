' Builds the T-SQL that creates the ttStatement user-defined table type, a row layout for
' statement lines with customer, billing address, transaction and aging-bucket columns. The
' constructor registers the object under its name, lists usptmpStatementsGetRecordInsert in
' DependentProcs and sets IsTableType. Create_Table_Sql calls Drop_Object and returns the CREATE
' TYPE script only when the requested version is 1.0.161 or later; for lower versions it returns
' an empty string.
Imports SSSettings
Imports MiroRia
Imports ObraVan

Public Class ttStatement
    Inherits TableBase

    ''' <summary>
    ''' MyBase.New has to be the first statement of a VB constructor, so the DependentProcs entry
    ''' and the IsTableType flag are set only after the base has taken the name and both databases.
    ''' </summary>
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("ttStatement", pSource, pTarget)
        DependentProcs.Add("usptmpStatementsGetRecordInsert")
        IsTableType = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb = New System.Text.StringBuilder
        ' System.Version compares each component as a number, so "1.0.99" is below "1.0.161" even
        ' though it sorts higher as text; a malformed or null version string throws here, before
        ' Drop_Object runs.
        If New Version(pCheckVerision) >= New Version("1.0.161") Then
            Drop_Object()
            sb.AppendLine("CREATE TYPE ttStatement AS TABLE ")
            sb.AppendLine("(")
            ' Because Id defaults to newid(), rows inserted into a variable of this type without
            ' an Id still get a unique key.
            sb.AppendLine("    Id uniqueidentifier not null default newid(),")
            sb.AppendLine("    SortOrder int, ")
            sb.AppendLine("    StatementDate datetime, ")
            sb.AppendLine("    CompanyAddress nvarchar(4000),")
            sb.AppendLine("    CustomerId uniqueidentifier,")
            sb.AppendLine("    TopCustomerId uniqueidentifier,")
            sb.AppendLine("    TopCustomerName nvarchar(255),")
            sb.AppendLine("    CListID nvarchar(50),")
            sb.AppendLine("    CName nvarchar(50),")
            sb.AppendLine("    CFullName nvarchar(4000),")
            sb.AppendLine("    DisplayName nvarchar(255),")
            sb.AppendLine("    CBAddr1 nvarchar(255),")
            sb.AppendLine("    CBAddr2 nvarchar(255),")
            sb.AppendLine("    CBAddr3 nvarchar(255),")
            sb.AppendLine("    CBAddr4 nvarchar(255),")
            sb.AppendLine("    CBCity nvarchar(255),")
            sb.AppendLine("    CBState nvarchar(255),")
            sb.AppendLine("    CBPostalCode nvarchar(255),")
            sb.AppendLine("    QBTransactionId uniqueidentifier,")
            sb.AppendLine("    QBTransactionLineId uniqueidentifier,")
            sb.AppendLine("    TxnType nvarchar(25),")
            sb.AppendLine("    TimeCreated datetime,")
            sb.AppendLine("    TxnDate datetime,")
            sb.AppendLine("    DueDate datetime,")
            sb.AppendLine("    TxnDesc nvarchar(max),")
            sb.AppendLine("    TxnAmount decimal(18, 2),")
            sb.AppendLine("    Balance decimal(18, 2),")
            sb.AppendLine("    TxnSortOrder int,")
            ' ItemSortOrder keeps one decimal place, so a value such as 2.5 can sort between 2 and
            ' 3; the money columns keep two places.
            sb.AppendLine("    ItemSortOrder decimal(18, 1),")
            sb.AppendLine("    DaysPastDue int,")
            sb.AppendLine("    CurrentDue decimal(18, 2),")
            sb.AppendLine("    DaysPastDue1To30 decimal(18, 2),")
            sb.AppendLine("    DaysPastDue31To60 decimal(18, 2),")
            sb.AppendLine("    DaysPastDue61To90 decimal(18, 2),")
            sb.AppendLine("    DaysPastDueOver90 decimal(18, 2),")
            sb.AppendLine("    AmountDue decimal(18, 2)")
            sb.AppendLine(")")
        End If
        'return the final sql
        Return sb.ToString
    End Function

End Class
