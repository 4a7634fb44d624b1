' Builds the attribute list of one event template, identified by id and version, and supplies the
' audit descriptions and sequence numbers that the shared attribute base uses when links are
' changed. GetHeaders loads the template with FindFast, walks its attribute links, resolves each
' to its attribute definition through NavigableRndvEtAu, maps the pair to a DTO and returns them
' ordered by Sequence. The interface method only forwards to GetHeaders. The three audit overrides
' return fixed descriptions, and GetSequenceNumber looks at both tracked and stored links.
Imports PostSharp.Patterns.Model
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports System.Diagnostics.CodeAnalysis
Imports RnD.Common.Enums

Namespace EventTemplate

    Public Class EventTemplateAttributes

        Inherits AttributeBase(Of RndvEtAu, RndvEt)
        Implements IEventTemplateAttributes

#Region "Constructor"

        ''' <summary>
        ''' Constructor
        ''' </summary>
        <IntentionallyExposedAttribute>
        Friend Sub New(ByVal aSession As ISession(Of Global.RnD.Model.EF.RnDConnection))
            MyBase.New(aSession)
        End Sub

#End Region

#Region "Public methods"

#Region "GetHeader"

        Friend Overloads Function GetHeaders(ByVal aEventTemplateId As Decimal?, ByVal aEventTemplateVersion As Decimal?) As IQueryable(Of AttributeDTO)


            Dim lEventTemplate As RndvEt = Session.Context.RndvEt.FindFast(Session.Context, aEventTemplateId, aEventTemplateVersion)
            ' An unknown id and version pair gives an empty result rather than an exception.
            If lEventTemplate Is Nothing Then
                Return New List(Of AttributeDTO)().AsQueryable
            End If

            Dim lEventTemplateAttributes As List(Of AttributeDTO) = New List(Of AttributeDTO)

            Dim lAttributeDto As AttributeDTO
            Dim lRndvAu As RndvAu
            ' Each link row is paired with its attribute definition, so that
            ' GetAssociatedAttributeEntity can merge the definition's properties with the link's
            ' own values.
            For Each lRndvEtAu As RndvEtAu In lEventTemplate.RndvEtAu
                '    ...ET attribute
                lRndvAu = New NavigableRndvEtAu(Me.Session, lRndvEtAu, True).RndvAu
                '    ...ET attribute assigned
                '                 ...set own properties
                lAttributeDto = GetAssociatedAttributeEntity(lRndvAu, lRndvEtAu)

                ' Parent id and version are copied from the arguments, not read from the link row.
                lAttributeDto.ParentId = aEventTemplateId
                lAttributeDto.ParentVersion = aEventTemplateVersion

                lEventTemplateAttributes.Add(lAttributeDto)
            Next

            ' Sorting runs in memory on the built list, so AsQueryable wraps LINQ to Objects, and
            ' later operators do not reach the database.
            Return lEventTemplateAttributes.OrderBy(Function(x) x.Sequence).AsQueryable
        End Function


        Private Function IEventTemplateAttributes_GetHeaders(ByVal aEventTemplateId As Decimal?, ByVal aEventTemplateVersion As Decimal?) As IQueryable(Of AttributeDTO) Implements IEventTemplateAttributes.GetHeaders
            Return Me.GetHeaders(aEventTemplateId, aEventTemplateVersion)
        End Function


#End Region


#Region "GetUpdatedState"

        ''' <summary>
        ''' Function for getting audit state
        ''' </summary>
        ''' <param name="aEntityObject"></param>
        Protected Friend Overrides Function GetUpdatedState(ByVal aEntityObject As Object) As AttributeAuditDetails

            ' aEntityObject is ignored, so every update is audited with the same description.
            Return New AttributeAuditDetails() With {.What = What.EventTemplateProperties.GetDescription()}

        End Function

#End Region

#Region "GetAddedState"

        ''' <summary>
        ''' Function for getting audit state
        ''' </summary>
        ''' <param name="aEntityObject"></param>
        Protected Friend Overrides Function GetAddedState(ByVal aEntityObject As Object) As AttributeAuditDetails

            Return New AttributeAuditDetails() With {.What = What.EventTemplateAttributeAdded.GetDescription()}

        End Function

#End Region

#Region "GetDeletedState"

        ''' <summary>
        ''' Function for getting audit state
        ''' </summary>
        ''' <param name="aEntityObject"></param>
        Protected Friend Overrides Function GetDeletedState(ByVal aEntityObject As Object) As AttributeAuditDetails

            Return New AttributeAuditDetails() With {.What = What.EventTemplateAttributeDeleted.GetDescription()}

        End Function

#End Region

#End Region

#Region "Private methods"

        ''' <summary>
        ''' Uses the highest AUSEQ among the template's links plus one, or 1 when none exist.
        ''' Example: stored links with AUSEQ 1, 2 and 3 and one added but unsaved link with 4 give
        ''' 5.
        ''' </summary>
        Protected Overrides Function GetSequenceNumber(ByVal aParentInstance As RndvEt) As Decimal
            ' Local holds links tracked by the context, including ones added but not yet saved, so
            ' several links added before one save still get distinct numbers.
            Dim lUsedSequences = (From aX In Session.Context.RndvEtAu.Local Where aX.ET = aParentInstance.ET AndAlso aX.VERSION = aParentInstance.VERSION).ToList()
            ' Rows can appear in both lists, but only the maximum is used, so duplicates do not
            ' change the result.
            lUsedSequences.AddRange((From aX In Session.Context.RndvEtAu Where aX.ET = aParentInstance.ET AndAlso aX.VERSION = aParentInstance.VERSION).ToList())

            If Not lUsedSequences.Any Then
                Return 1
            Else
                Return lUsedSequences.Select(Function(aX) aX.AUSEQ).Max() + 1
            End If
        End Function

#End Region

    End Class

End Namespace
