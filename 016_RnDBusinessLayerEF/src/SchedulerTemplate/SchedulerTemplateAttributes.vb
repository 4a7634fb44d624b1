' Manages the attribute links of a scheduler template, which is identified by an id and a version,
' and supplies the template-specific audit texts and sequence numbering that the inherited
' attribute logic relies on. GetHeaders reads the template's current links and turns each one into
' an attribute DTO tagged with its parent template. GetSequenceNumber looks at both links already
' pending in the session context and links stored in the database, so new links get a unique,
' increasing sequence.
Imports RnD.BusinessLayer.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports System.Data.Entity
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Audit
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Layout
Imports RnD.Common.Enums

Namespace SchedulerTemplate
    Public Class SchedulerTemplateAttributes
        Inherits Attribute.AttributeBase(Of RndvSchtAu, RndvScht)
        Implements ISchedulerTemplateAttributes

        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Returns an empty result when no template matches the id and version; otherwise each link
        ''' is resolved to its attribute, mapped, stamped with the parent keys and sorted by
        ''' Sequence in memory.
        ''' </summary>
        Friend Function GetHeaders(ByVal aSchedulerTemplateId As Nullable(Of Decimal), ByVal aSchedulerTemplateVersion As Nullable(Of Decimal)) As IQueryable(Of AttributeDTO) Implements ISchedulerTemplateAttributes.GetHeaders

            Dim lRndvScht = Session.Context.RndvScht.FindFast(Session.Context, aSchedulerTemplateId, aSchedulerTemplateVersion)

            Dim lList As New List(Of AttributeDTO)

            If lRndvScht IsNot Nothing Then
                For Each lRndvSchtAu As RndvSchtAu In lRndvScht.RndvSchtAu
                    ' The link is wrapped in a navigable object to reach its related attribute
                    ' record.
                    Dim lAu = New RnD.BusinessLayer.EF.Navigable.NavigableRndvSchtAu(Session, lRndvSchtAu, True).RndvAu
                    Dim lAttrDto = GetAssociatedAttributeEntity(lAu, lRndvSchtAu)
                    lAttrDto.ParentId = aSchedulerTemplateId
                    lAttrDto.ParentVersion = aSchedulerTemplateVersion
                    lList.Add(lAttrDto)
                Next
            End If
            Return lList.OrderBy(Function(x) x.Sequence).AsQueryable
        End Function

        ''' <summary>
        ''' The entity argument is ignored; the added, updated and deleted states differ only in the
        ''' description taken from the What enum.
        ''' </summary>
        Protected Friend Overrides Function GetUpdatedState(ByVal aEntityObject As Object) As Attribute.AttributeAuditDetails
            Return New Attribute.AttributeAuditDetails() With {.What = What.SchedulerTemplateAttributeUpdated.GetDescription}
        End Function

        Protected Friend Overrides Function GetAddedState(ByVal aEntityObject As Object) As Attribute.AttributeAuditDetails
            Return New Attribute.AttributeAuditDetails() With {.What = What.SchedulerTemplateAttributeAdded.GetDescription}
        End Function

        Protected Friend Overrides Function GetDeletedState(ByVal aEntityObject As Object) As Attribute.AttributeAuditDetails
            Return New Attribute.AttributeAuditDetails() With {.What = What.SchedulerTemplateAttributeDeleted.GetDescription}
        End Function

        ''' <summary>
        ''' Example: if stored links for this template have AUSEQ 1 and 3 and a pending link has
        ''' AUSEQ 4, the result is 5.
        ''' </summary>
        Protected Overrides Function GetSequenceNumber(ByVal aParentInstance As RndvScht) As Decimal
            Dim lNewAUSEQ As Decimal
            ' Pending local entries are included so that several links added before saving do not
            ' get the same sequence.
            Dim lAuList = (From aX In Session.Context.RndvSchtAu.Local
                           Where aX.SCHT = aParentInstance.SCHT AndAlso aX.VERSION = aParentInstance.VERSION).ToList
            lAuList.AddRange((From aX In Session.Context.RndvSchtAu
                              Where aX.SCHT = aParentInstance.SCHT AndAlso aX.VERSION = aParentInstance.VERSION
                             ).ToList())

            ' A template with no links starts its sequence at 1.
            If Not lAuList.Any() Then
                lNewAUSEQ = 1
            Else
                lNewAUSEQ = lAuList.Select(Function(aX) aX.AUSEQ).Max + 1
            End If
            Return lNewAUSEQ
        End Function

    End Class
End Namespace
