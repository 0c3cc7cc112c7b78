' Builds the CREATE script for tblQboKeysEx: one row per RealmId, holding an access token, a
' refresh token and a date for each, plus two optional TSheet fields. Indexes_And_Foreign_Keys is
' not overridden, and the constructor does not set IsNewTable.
Imports SSSettings
Imports ObraVan

Public Class tblQboKeysEx
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblQboKeysEx",
                   pSource, pTarget)
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim bSql As New System.Text.StringBuilder
        '----------------------------------------------------------------------------------------
        Drop_Object()
        '----------------------------------------------------------------------------------------
        bSql.AppendLine("SET ANSI_NULLS ON; ")
        bSql.AppendLine("SET QUOTED_IDENTIFIER ON; ")
        bSql.AppendLine("CREATE TABLE tblQboKeysEx(")
        ' nvarchar(450) takes up to 900 bytes, exactly the clustered key limit, so a wider column
        ' could let a long value go over the key limit on insert.
        bSql.AppendLine("[RealmId] [nvarchar](450) NOT NULL,")
        bSql.AppendLine("[AccessToken] [nvarchar](4000) NOT NULL,")
        ' Both date columns are NOT NULL with no default, so every insert must give them along
        ' with the tokens.
        bSql.AppendLine("[ATutcDate] [datetime] NOT NULL,")
        bSql.AppendLine("[RefreshToken] [nvarchar](4000) NOT NULL,")
        bSql.AppendLine("[RTutcDate] [datetime] NOT NULL,")
        bSql.AppendLine("TSheetExpires datetime null,")
        bSql.AppendLine("TSheetAccessToken nvarchar(4000) null,")
        bSql.AppendLine(" CONSTRAINT PK_tblQboKeysEx PRIMARY KEY CLUSTERED ")
        bSql.AppendLine("(RealmId ASC) WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]) ON [PRIMARY]")
        '----------------------------------------------------------------------------------------
        Return bSql.ToString
    End Function

End Class
