' Copies license rows into a recreated tblLicense keyed on the smallint WID. The create script
' drops the current table first. The field map pairs only WID with a target column of the same
' name and gives every other source column an empty name.
Imports system.text
Imports SSDB.DbQuery.Definition

Public Class tblLicense
    Inherits TableBase

    Public Sub New(ByRef pSource As SSDB.Database, ByRef pTarget As SSDB.Database)
        MyBase.New("tblLicense", pSource, pTarget)
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim vSQL As New System.Text.StringBuilder

        Me.Drop_Object()
        vSQL.AppendLine("SET ANSI_NULLS ON;")
        vSQL.AppendLine("SET QUOTED_IDENTIFIER ON;")
        vSQL.AppendLine("CREATE TABLE [dbo].[tblLicense](")
        ' WID has no IDENTITY, so each row's key comes from the inserted value and must be unique
        ' across rows.
        vSQL.AppendLine("    [WID] [smallint] NOT NULL,")
        vSQL.AppendLine("    [WInUse] [smallint] NOT NULL CONSTRAINT [DF_tblLicense_WInUse] DEFAULT ((0)),")
        vSQL.AppendLine("    [UserId] [int] NOT NULL CONSTRAINT [DF_tblLicense_UserId] DEFAULT ((0)),")
        vSQL.AppendLine("    [WLogonDate] [datetime] NULL,")
        vSQL.AppendLine("    [WLogonIn] [datetime] NULL,")
        vSQL.AppendLine("    [WLogonOut] [datetime] NULL,")
        vSQL.AppendLine("CONSTRAINT [PK_tblLicense] PRIMARY KEY CLUSTERED ([WID] ASC)) ON [PRIMARY];")

        Return vSQL.ToString
    End Function


    Protected Overrides Function Get_Field_List() As System.Collections.Hashtable

        Dim vField_List As New Hashtable
        Dim vEnumerator As System.Collections.IEnumerator
        ' The 1 = 2 filter returns no rows, only the source column list that the map is built
        ' from.
        Dim vSql As String = "select top 1 * from [" & Me.TableName & "] where 1 = 2"

        Using vData As DataTable = m_Source.Execute_DataTable(vSql)
            vEnumerator = vData.Columns.GetEnumerator
            Do While vEnumerator.MoveNext = True
                Dim vColumn As DataColumn = vEnumerator.Current
                Select Case vColumn.ColumnName
                    Case "WID"
                        vField_List.Add(vColumn.ColumnName, New TxField(vColumn.ColumnName, vColumn.ColumnName))

                    Case Else
                        vField_List.Add(vColumn.ColumnName, New TxField(vColumn.ColumnName, ""))

                End Select
            Loop
        End Using

        Return vField_List

    End Function


End Class
