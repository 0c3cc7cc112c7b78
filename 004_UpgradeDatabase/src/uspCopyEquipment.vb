' Builds the T-SQL that creates a stored procedure which copies every equipment row of one
' customer onto another customer, giving each copy a new key. The constructor registers the
' procedure name with the base class and flags the object as a procedure. Create_Table_Sql has no
' version check, so it calls Drop_Object and returns the full script on every call, headed by a
' banner that carries the current time and the version passed in.
Imports SSDBTypes
Imports System.Text
Public Class uspCopyEquipment
	Inherits UpgradeDatabase.TableBase

	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("uspCopyEquipment", pSource, pTarget)
		Me.IsProc = True
	End Sub
	Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
		Dim newTable = New StringBuilder
		' Drop_Object runs before the text is built, and it runs unconditionally here, unlike the
		' version-gated procedures.
		Drop_Object()
		newTable.AppendLine("/****** Object:  StoredProcedure " & TableName & "    Script Date: " & Date.Now.ToString() & "   Version: " & pCheckVerision & " ******/")
		newTable.AppendLine("Create PROCEDURE [dbo].[uspCopyEquipment](")
		newTable.AppendLine("       @SourceCustomerId [uniqueidentifier],")
		newTable.AppendLine("       @DestinCustomerId [uniqueidentifier])")
		newTable.AppendLine("   AS")
		newTable.AppendLine("BEGIN")
		newTable.AppendLine("  SET NOCOUNT ON;")
		newTable.AppendLine("	Declare @Id [uniqueidentifier]")
		newTable.AppendLine("	Declare @t table(Id [uniqueidentifier])")
		' The source ids are captured into @t before anything is inserted. If source and
		' destination are the same customer, the new copies are not picked up and copied again, so
		' the loop still ends.
		newTable.AppendLine("	insert @t Select id from dbo.tblEquipment where CustomerId = @SourceCustomerId ")
		newTable.AppendLine("	while exists(Select * from @t)")
		newTable.AppendLine("  begin")
		' Each pass takes one id and removes it from @t, so the loop runs once per captured row.
		' An empty source gives zero passes.
		newTable.AppendLine("	Select top 1 @id = id from @t")
		newTable.AppendLine("	Delete @t where id = @id")
		newTable.AppendLine("	INSERT INTO tblEquipment")
		newTable.AppendLine("						  (Id, CustomerId, EItem, EDescription, ELocation, EModel, ESerial, EInstallDate, EWarrantyExpires, EStatus, ENotes, EUDF1, EUDF2, EUDF3, EUDF4, EUDF5, EUDF6, EUDF7, EUDF8, EUDF9, ")
		newTable.AppendLine("						  EUDF10, EUDF11, EUDF12, EQuantity, ERate, ELastServiceDate, ENextServiceDate)")
		' NewID() gives each copy its own key, and CustomerId is replaced by the destination. All
		' other columns are carried over as they are.
		newTable.AppendLine("	SELECT     NewID(), @DestinCustomerId, EItem, EDescription, ELocation, EModel, ESerial, EInstallDate, EWarrantyExpires, EStatus, ENotes, EUDF1, EUDF2, EUDF3, EUDF4, EUDF5, EUDF6, EUDF7, EUDF8, EUDF9, ")
		newTable.AppendLine("						  EUDF10, EUDF11, EUDF12, EQuantity, ERate, ELastServiceDate, ENextServiceDate")
		newTable.AppendLine("	FROM         tblEquipment where id = @ID")
		newTable.AppendLine("  End")
		newTable.AppendLine("End")
		Return newTable.ToString
	End Function
End Class
