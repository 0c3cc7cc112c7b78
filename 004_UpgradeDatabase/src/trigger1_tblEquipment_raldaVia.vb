''' <summary>
''' Builds the script for an AFTER INSERT, UPDATE trigger on tblEquipment that may call
''' dbo.uspiFleetLogSetupChange with 7, depending on the inserted ELocation.
''' </summary>
Public Class trigger1_tblEquipment_raldaVia
    Inherits TableBase
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("trigger1_tblEquipment_raldaVia", pSource, pTarget)
        Me.IsTrigger = True
    End Sub
    ''' <summary>
    ''' Unlike the other raldaVia triggers, this one is built for every schema version.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim b As New System.Text.StringBuilder
        ' No version check guards this call, so Drop_Object runs every time the script is
        ' requested.
        Drop_Object()
        b.AppendLine("Create TRIGGER [dbo].[trigger1_tblEquipment_raldaVia]")
        b.AppendLine("   ON  [dbo].[tblEquipment]")
        b.AppendLine("   AFTER INSERT,UPDATE")
        b.AppendLine("AS")
        b.AppendLine("BEGIN")
        b.AppendLine("    SET NOCOUNT ON;")
        b.AppendLine("	Declare @ELocation nVarchar(50)")
        ' When several rows are inserted, this assignment keeps the location of only one of them.
        ' The procedure runs only when that value is not null and no tblEquipment row has it.
        b.AppendLine("	Select @ELocation = ELocation from inserted ")
        b.AppendLine("	if not Exists(Select (1) from dbo.tblEquipment where ELocation = @ELocation) and @ELocation is not null")
        b.AppendLine("		exec dbo.uspiFleetLogSetupChange 7")
        b.AppendLine("END")
        Return b.ToString()
    End Function
End Class
