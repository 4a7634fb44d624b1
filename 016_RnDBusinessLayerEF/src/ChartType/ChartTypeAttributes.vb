' Lists and audits the attributes linked to one chart type version, building on AttributeBase for
' RndvCyAu link rows under an RndvCy parent. GetHeaders walks the chart type's link rows and
' resolves each to its RndvAu attribute through NavigableRndvCyAu. It turns each one into a DTO
' stamped with the parent id and version, fills the value lists, and returns the result sorted by
' Sequence. The audit overrides supply the action text for updates, inserts and deletes.
' GetSequenceNumber picks the next AUSEQ number for a new link.
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Attributes.Licenses
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace ChartType
    Public Class ChartTypeAttributes
        Inherits AttributeBase(Of RndvCyAu, RndvCy)
        Implements IChartTypeAttributes

        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Friend Overloads Function GetHeaders(aChartTypeId As Decimal?, aChartTypeVersion As Decimal?) As IQueryable(Of AttributeDTO) Implements IChartTypeAttributes.GetHeaders

            Dim lChartType As RndvCy = Me.Session.Context.RndvCy.FindFast(Me.Session.Context, aChartTypeId, aChartTypeVersion)

            Dim lResults As New List(Of AttributeDTO)
            For Each lRndvCyAu In lChartType.RndvCyAu

                Dim lReference = New NavigableRndvCyAu(Me.Session, lRndvCyAu, True).RndvAu
                Dim lAdditionalAttributeDto = GetAssociatedAttributeEntity(lReference, lRndvCyAu)
                ' The parent id and version come from the arguments, so each DTO can be tied back
                ' to the chart type it was read for.
                lAdditionalAttributeDto.ParentId = aChartTypeId
                lAdditionalAttributeDto.ParentVersion = aChartTypeVersion
                lResults.Add(lAdditionalAttributeDto)

            Next
            ' FillValueList runs once over the finished list rather than once per attribute.
            FillValueList(lResults)

            ' The sort happens in memory, and AsQueryable only wraps the list. Any further query
            ' operators run against these objects, not the database.
            Return lResults.OrderBy(Function(x) x.Sequence).AsQueryable

        End Function

#Region "Audit functions"

        ''' <summary>
        ''' Each audit override ignores its entity argument and returns only the fixed description
        ''' of its action.
        ''' </summary>
        Protected Friend Overrides Function GetUpdatedState(aEntityObject As Object) As AttributeAuditDetails
            Return New AttributeAuditDetails With {.What = Enums.What.UpdateCyAu_Attribute.GetDescription}
        End Function

        Protected Friend Overrides Function GetAddedState(aEntityObject As Object) As AttributeAuditDetails
            Return New AttributeAuditDetails With {.What = Enums.What.InsertCyAu_Attribute.GetDescription}
        End Function

        Protected Friend Overrides Function GetDeletedState(aEntityObject As Object) As AttributeAuditDetails
            Return New AttributeAuditDetails With {.What = Enums.What.DeleteCyAu_Attribute.GetDescription}
        End Function

#End Region

#Region "Protected functions"

        Protected Overrides Function GetSequenceNumber(aParentInstance As RndvCy) As Decimal
            ' Local holds the entities the context is tracking, including links that were added
            ' but not yet saved. This lets several new links in one session get increasing
            ' numbers.
            Dim lAxsList = Me.Session.Context.RndvCyAu.Local.Where(Function(aX) aX.CY = aParentInstance.CY AndAlso aX.VERSION = aParentInstance.VERSION).ToList
            ' Saved rows are added from the database as well. A row that is both tracked and saved
            ' appears twice, but that cannot change the maximum.
            lAxsList.AddRange((From aX In Me.Session.Context.RndvCyAu Where (aX.CY = aParentInstance.CY AndAlso aX.VERSION = aParentInstance.VERSION)).ToList)

            If (Not lAxsList.Any()) Then
                Return 1
            End If

            ' For example, existing AUSEQ values 1, 2 and 5 give 6; with no links at all, the
            ' check above returns 1.
            Return lAxsList.Select(Function(aX) aX.AUSEQ).Max() + 1
        End Function

#End Region

    End Class
End Namespace
