' Lists the attributes linked to a sample type record, found by id and version, as attribute DTOs,
' and supplies the audit descriptions and sequence numbers that the attribute base class asks for.
' GetHeaders finds the record and turns each linked RndvStAu row into a DTO through the inherited
' GetAssociatedAttributeEntity. It stamps each DTO with the parent keys, fills its value lists,
' and returns the DTOs sorted by sequence. GetSequenceNumber picks the next free sequence for a
' new link under one parent.
Imports System.Data.Entity
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace SampleType
    Public Class SampleTypeAttributes
        Inherits Attribute.AttributeBase(Of RndvStAu, SampleTypeRecord)
        Implements BusinessLayer.Interfaces.ISampleTypeAttributes

        Friend Sub New(aSession As Interfaces.ISession(Of RnD.Model.EF.RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' When no record matches the id and version, the loop is skipped and an empty sequence is
        ''' still passed through FillValueList and returned.
        ''' </summary>
        Friend Function GetHeaders(aSampleTypeId As Decimal?, aSampleTypeVersion As Decimal?) As IQueryable(Of BusinessLayer.Interfaces.Model.AttributeDTO) Implements BusinessLayer.Interfaces.ISampleTypeAttributes.GetHeaders
            Dim lSampleType As SampleTypeRecord = Session.Context.RndvSt.FindFast(Session.Context, aSampleTypeId, aSampleTypeVersion)

            Dim rSampleTypeAttributes As New List(Of BusinessLayer.Interfaces.Model.AttributeDTO)

            If lSampleType IsNot Nothing Then
                For Each lSampleTypeAttribute As RndvStAu In lSampleType.RndvStAu
                    ' The navigable wrapper resolves the attribute definition that this link row
                    ' points to.
                    Dim lAttribute As RndvAu = New EF.Navigable.NavigableRndvStAu(Session, lSampleTypeAttribute, True).RndvAu
                    Dim lHeader As BusinessLayer.Interfaces.Model.AttributeDTO = GetAssociatedAttributeEntity(lAttribute, lSampleTypeAttribute)
                    ' The parent keys come from the arguments, not from the found record.
                    lHeader.ParentId = aSampleTypeId
                    lHeader.ParentVersion = aSampleTypeVersion
                    rSampleTypeAttributes.Add(lHeader)
                Next
            End If

            FillValueList(rSampleTypeAttributes)

            ' Sorting happens in memory; AsQueryable only wraps the list, so later queries run
            ' against it and not the database.
            Return rSampleTypeAttributes.OrderBy(Function(x) x.Sequence).AsQueryable()
        End Function

        ''' <summary>
        ''' The audit description is fixed and does not depend on the entity passed in.
        ''' </summary>
        Protected Friend Overrides Function GetUpdatedState(aEntityObject As Object) As Attribute.AttributeAuditDetails
            Return New Attribute.AttributeAuditDetails() With {.What = What.BodyPlanAttributeUpdated.GetDescription}
        End Function

        Protected Friend Overrides Function GetAddedState(aEntityObject As Object) As Attribute.AttributeAuditDetails
            Return New Attribute.AttributeAuditDetails() With {.What = What.BodyPlanAttributeAdded.GetDescription}
        End Function

        Protected Friend Overrides Function GetDeletedState(aEntityObject As Object) As Attribute.AttributeAuditDetails
            Return New Attribute.AttributeAuditDetails() With {.What = What.BodyPlanAttributeDeleted.GetDescription}
        End Function

        Protected Overrides Function GetSequenceNumber(aParentInstance As SampleTypeRecord) As Decimal
            ' Tracked local entities, including links added but not yet saved, are combined with
            ' database rows so a new link is numbered after unsaved ones. A row present in both is
            ' counted twice, which does not change the maximum.
            Dim lBodyPlanAttributes As List(Of RndvStAu) = Session.Context.RndvStAu.Local.Where(Function(aX) aX.ST = aParentInstance.ST AndAlso aX.VERSION = aParentInstance.VERSION).ToList
            lBodyPlanAttributes.AddRange(Session.Context.RndvStAu.Where(Function(aX) aX.ST = aParentInstance.ST AndAlso aX.VERSION = aParentInstance.VERSION).ToList)
            ' Example: existing sequences 1, 2 and 5 give 6; a parent with no links gives 1.
            If Not lBodyPlanAttributes.Any Then
                Return 1
            Else
                Return lBodyPlanAttributes.Select(Function(aX) aX.AUSEQ).Max + 1
            End If
        End Function

    End Class
End Namespace
