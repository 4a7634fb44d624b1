' Lists a contact's attributes as DTOs and supplies the contact-specific parts the shared
' attribute base class needs: audit texts and the next sequence number. Reading starts from the
' contact row, walks its link rows, resolves each linked attribute and tags the DTO with the
' contact id. Sequence numbers count both saved rows and rows added to the context but not yet
' saved.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.UserManagement
Imports RnD.Common.Enums
Imports RnD.Model
Imports RnD.Model.EF
Imports RnD.Model.Objects
Imports System.Data.Entity

Namespace UserManagement
    Public Class ContactAttributes
        Inherits Attribute.AttributeBase(Of RndvContactAu, RndvContact)
        Implements IContactAttributes

        Friend Sub New(aSession As Interfaces.ISession(Of RnD.Model.EF.RnDConnection))
            MyBase.New(aSession)
        End Sub

        Function GetAttributes(aContactId As Decimal?) As IQueryable(Of AttributeDTO) Implements IContactAttributes.GetAttributes
            Dim lAttributeList As New List(Of AttributeDTO)

            'Get the contact 
            Dim lContact As RndvContact = Session.Context.RndvContact.Where(Function(lC) lC.CONTACT = aContactId).SingleOrDefault

            'Fetch the attributes for the respective contact
            For Each lContactAttribute In lContact.RndvContactAu
                ' Each link row is wrapped in a navigable view to reach its attribute entity, and
                ' the base class then builds the DTO from the attribute and the link row.
                Dim lAttribute = New EF.Navigable.NavigableRndvContactAu(Session, lContactAttribute, True).RndvAu
                Dim lAttributeEntity = GetAssociatedAttributeEntity(lAttribute, lContactAttribute)
                lAttributeEntity.ParentId = aContactId
                lAttributeList.Add(lAttributeEntity)
            Next
            ' The list is already built in memory, so any further query operators run in memory,
            ' not in the database.
            Return lAttributeList.AsQueryable
        End Function

#Region " Audit Overrides "
        ''' <summary>
        ''' All three audit overrides ignore the entity and set only the What text, taken from the
        ''' matching enum description.
        ''' </summary>
        Protected Friend Overrides Function GetUpdatedState(aEntityObject As Object) As Attribute.AttributeAuditDetails
            Return New Attribute.AttributeAuditDetails() With {
             .What = What.ContactAttributeUpdated.GetDescription
            }
        End Function

        Protected Friend Overrides Function GetAddedState(aEntityObject As Object) As Attribute.AttributeAuditDetails
            Return New Attribute.AttributeAuditDetails() With {
               .What = What.ContactAttributeAdded.GetDescription
           }
        End Function

        Protected Friend Overrides Function GetDeletedState(aEntityObject As Object) As Attribute.AttributeAuditDetails
            Return New Attribute.AttributeAuditDetails() With {
               .What = What.ContactAttributeRemoved.GetDescription
           }
        End Function


        Protected Overrides Function GetSequenceNumber(aParentInstance As RndvContact) As Decimal
            'Check if there are any contact attributes that have been added to this session but not yet saved.
            'This is to ensure that if the function is called multiple times, the value for the attribute is unique

            Dim lContactAttributesInSession = Session.Context.RndvContactAu.Local.Where(
                Function(aX) aX.CONTACT = aParentInstance.CONTACT).ToList
            ' Rows that appear in both the local set and the database result are harmless here
            ' because only the maximum is used.
            lContactAttributesInSession.AddRange(Session.Context.RndvContactAu.Where(
                Function(aX) aX.CONTACT = aParentInstance.CONTACT).ToList)

            If lContactAttributesInSession.Any Then
                ' Example: saved sequences 1 and 2 plus an unsaved row with 3 give 4, while a
                ' contact with no rows starts at 1.
                Return lContactAttributesInSession.Select(Function(aX) aX.AUSEQ).Max() + 1
            Else
                Return 1
            End If
        End Function
#End Region

    End Class
End Namespace
