' Keeps the equipment rows linked to one service agreement, and loads them when it is built from
' the contract-equipment table with the agreement's Id as the link value. Each loaded row is
' wrapped in an item bound to the same agreement. Adding creates an item in memory only. Removal
' always goes through RemoveAt, which deletes the row through a data object before dropping it
' from the list. Ids are compared as parsed Guids, so the same Guid in a different case or format
' still matches.
Imports System.Runtime.InteropServices
Imports MiroRia.Data

Namespace ObraVan.DataClasses
    <Guid("2155B356-2232-40ca-BD42-87602E130F13"), _
        ClassInterface(ClassInterfaceType.None), _
        ProgId("ObraVan.ServiceAgreementEquipmentCollection")> _
    Public Class ServiceAgreementEquipmentCollection
        Inherits DataCollection
        Implements IServiceAgreementEquipmentCollection

        Private m_Parent As ServiceAgreement

        Public Sub New(pParent As ServiceAgreement)
            MyBase.New(My.DatabaseType, My.ConnectionString)
            m_Parent = pParent
            MyBase.TableName = "tblContractEquipment"
            MyBase.LinkField = "ContractId"
            MyBase.LinkValue = m_Parent.Id
            Load_Collection()
        End Sub

        ''' <summary>
        ''' Wraps a loaded row in an item bound to this collection's parent agreement.
        ''' </summary>
        Public Overrides Sub Add(pList As DataList)
            List.Add(New ServiceAgreementEquipmentItem(m_Parent, pList))
        End Sub

        ''' <summary>
        ''' The new item is only added to the in-memory list; storing it in the database is left to
        ''' the item's Save.
        ''' </summary>
        Public Overloads Function Add(pEquipmentGuid As String) As ServiceAgreementEquipmentItem Implements IServiceAgreementEquipmentCollection.Add
            Dim tChild As New ServiceAgreementEquipmentItem(m_Parent, pEquipmentGuid)
            List.Add(tChild)
            Return tChild
        End Function

        Default Public ReadOnly Property Item(ByVal pIndex As Integer) As ServiceAgreementEquipmentItem Implements IServiceAgreementEquipmentCollection.Item
            Get
                Item = DirectCast(List.Item(pIndex), ServiceAgreementEquipmentItem)
            End Get
        End Property

        Public Shadows ReadOnly Property Count() As Integer Implements IServiceAgreementEquipmentCollection.Count
            Get
                Return MyBase.Count
            End Get
        End Property

        ''' <summary>
        ''' Matches on the row Id, not the equipment Id, and removes only the first match. If
        ''' nothing matches, it does nothing. New Guid throws if either Id is not a valid Guid
        ''' string.
        ''' </summary>
        Public Overloads Sub Remove(ByVal pEquipmentItem As ServiceAgreementEquipmentItem) Implements IServiceAgreementEquipmentCollection.Remove
            For cnt As Integer = 0 To List.Count - 1

                If New Guid(Me.Item(cnt).Id) = New Guid(pEquipmentItem.Id) Then
                    Me.RemoveAt(cnt)
                    Return
                End If

            Next
        End Sub

        ''' <summary>
        ''' Any index outside 0 to Count-1 throws, for example -1 or Count. The database delete runs
        ''' first, so if it throws, the item stays in the list.
        ''' </summary>
        Public Overloads Sub RemoveAt(ByVal pIndex As Integer) Implements IServiceAgreementEquipmentCollection.RemoveAt
            If pIndex > -1 AndAlso pIndex < List.Count Then
                Using tObject As DataObject = My.Get_DataObject()
                    tObject.Delete_Object(Me.Item(pIndex))
                End Using
                List.RemoveAt(pIndex)
            Else
                Throw New IndexOutOfRangeException
            End If
        End Sub

        ''' <summary>
        ''' Compares the equipment Id, not the row Id, and an empty collection returns False.
        ''' </summary>
        Public Function ContainsId(pEquipmentGuid As String) As Boolean Implements IServiceAgreementEquipmentCollection.ContainsId
            For cnt As Integer = 0 To List.Count - 1
                If New Guid(Me.Item(cnt).EquipmentId) = New Guid(pEquipmentGuid) Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Removes only the first row for this equipment and deletes it from the database. A
        ''' duplicate link to the same equipment stays.
        ''' </summary>
        Public Overloads Sub RemoveId(pEquipmentGuid As String) Implements IServiceAgreementEquipmentCollection.RemoveId
            For cnt As Integer = 0 To List.Count - 1

                If New Guid(Me.Item(cnt).EquipmentId) = New Guid(pEquipmentGuid) Then
                    Me.RemoveAt(cnt)
                    Return
                End If

            Next
        End Sub

    End Class
End Namespace
