''' <summary>
''' Supplies TableBase with the definition of the tblRtzUpHandset table and returns a script that
''' recreates it, keyed by a newid() Guid. The constructor registers three stored procedures as
''' dependents of the table. Each row holds descriptive text for one handset number together with
''' status columns that have defaults.
''' </summary>
Public Class tblRtzUpHandset
    Inherits UpgradeDatabase.TableBase
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblRtzUpHandset", pSource, pTarget)

        With Me.DependentProcs
            .Add("uspRtzContacts")
            .Add("uspRtzEstimates")
            .Add("uspRtzHandsets")
        End With
    End Sub
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim pSB As New Text.StringBuilder

        ' Drop_Object is invoked before the script text is assembled, so each call to this method
        ' triggers it whatever version string is passed in.
        Drop_Object()

        pSB.AppendLine("SET ANSI_NULLS ON;")
        pSB.AppendLine("SET QUOTED_IDENTIFIER ON;")

        pSB.AppendLine("CREATE TABLE dbo.tblRtzUpHandset(")
        pSB.AppendLine("Id uniqueidentifier NOT NULL CONSTRAINT DF_tblRtzUpHandset_Id  DEFAULT (newid()),")
        pSB.AppendLine("HandsetNumber nvarchar(255) NOT NULL,")
        pSB.AppendLine("SalesRep nvarchar(255) NULL,")
        pSB.AppendLine("HandsetName nvarchar(50) NULL,")
        pSB.AppendLine("Model nvarchar(50) NULL,")
        pSB.AppendLine("SystemVersion nvarchar(50) NULL,")
        pSB.AppendLine("SystemName nvarchar(50) NULL,")
        pSB.AppendLine("BeldaraVersion nvarchar(50) NULL,")
        ' The three bit columns and DoReset are NOT NULL and default to 0. An insert that names
        ' only HandsetNumber therefore gives a row with every flag cleared.
        pSB.AppendLine("HandsetInfoChanged bit NOT NULL CONSTRAINT DF_tblRtzUpHandset_HandsetInfoChanged  DEFAULT ((0)),")
        pSB.AppendLine("SmallListsUp bit NOT NULL CONSTRAINT DF_tblRtzUpHandset_SmallListsUp  DEFAULT ((0)),")
        pSB.AppendLine("ItemListUp bit NOT NULL CONSTRAINT DF_tblRtzUpHandset_ItemListUp  DEFAULT ((0)),")
        ' DoReset is a smallint, unlike the bit flags above it, so it can hold values other than 0
        ' and 1.
        pSB.AppendLine("DoReset smallint NOT NULL CONSTRAINT DF_tblRtzUpHandset_DoReset DEFAULT ((0)),")
        pSB.AppendLine("CONSTRAINT PK_tblRtzUpHandset PRIMARY KEY CLUSTERED (Id ASC)) ON [PRIMARY];")

        Return pSB.ToString
    End Function
End Class
