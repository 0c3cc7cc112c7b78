' Represents one row linking a piece of equipment to a service agreement, either newly built with
' fresh Guids or wrapping a row already loaded. Both constructors call set_Field_Names to set the
' table, key field and Guid-key flag. Save passes the row to the base class only when the parent
' has a non-empty Id and the row has changed.
Imports System.Runtime.InteropServices
Imports MiroRia.Data

Namespace ObraVan.DataClasses
    <Guid("57250583-EF6A-4804-B873-9FE3FD374B97"), _
        ClassInterface(ClassInterfaceType.None), _
        ProgId("ObraVan.ServiceAgreementEquipmentItem")> _
    Public Class ServiceAgreementEquipmentItem
        Inherits DataClass
        Implements IServiceAgreementEquipmentItem

        Private m_Parent As ServiceAgreement

        Public Sub New(pParent As ServiceAgreement, pEquipmentId As String)
            m_Parent = pParent
            ' Must run before Get_Layout, which reads the table name and key field it sets.
            set_Field_Names()
            Using d_O As DataObject = My.Get_DataObject()
                ' Fills the empty layout with a new row Id, the parent's Guid and the equipment's
                ' Guid. pEquipmentId must parse as a Guid.
                m_List = d_O.Get_Layout(m_TableName, m_IdField)
                m_List.SetValue(m_IdField, Guid.NewGuid)
                m_List.SetValue("ContractId", New Guid(m_Parent.Id))
                m_List.SetValue("EquipmentId", New Guid(pEquipmentId))
                ForceAddNew = True
            End Using
        End Sub

        Public Sub New(pParent As ServiceAgreement, pList As DataList)
            m_Parent = pParent
            m_List = pList
            set_Field_Names()
        End Sub

        Public ReadOnly Property Id() As String Implements IServiceAgreementEquipmentItem.Id
            Get
                ' Returns the Guid in its standard string form, which the collection parses again
                ' when comparing.
                Return m_List(m_IdField).ToGuid.ToString
            End Get
        End Property

        Public ReadOnly Property ContractId() As Guid
            Get
                Return m_List("ContractId").ToGuid
            End Get
        End Property

        Public ReadOnly Property EquipmentId() As String Implements IServiceAgreementEquipmentItem.EquipmentId
            Get
                Return m_List("EquipmentId").ToGuid.ToString
            End Get
        End Property


        ''' <summary>
        ''' The parent Id is compared as a string with the all-zero Guid string, so a parent with
        ''' the empty Guid is never saved. Unchanged rows are skipped, and a null ContractId is
        ''' filled from the parent before saving.
        ''' </summary>
        Public Overloads Sub Save(pDataObject As DataObject, pUserId As String)
            If m_Parent.Id <> Guid.Empty.ToString Then
                If m_List.Changed Then
                    If m_List("ContractId").IsDBNull Then
                        m_List.SetValue("ContractId", m_Parent.Id)
                    End If

                    MyBase.Save(pDataObject, pUserId)

                End If
            End If
        End Sub

        Private Sub set_Field_Names()
            m_IdField = "Id"
            m_TableName = "tblContractEquipment"
            m_IdIsGuid = True
        End Sub

    End Class
End Namespace
