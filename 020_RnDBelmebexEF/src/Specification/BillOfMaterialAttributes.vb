' Builds audit records and sequence numbers for attribute rows of bill-of-material items, plugging
' into AttributeBase, which pairs RndvBomItemAu attribute entities with their RndvBomItem parents.
' The three Get...State overrides follow one pattern: they cast the entity, collect its key values
' through GetAuditParameters, and tag the record with the matching add, delete or update action
' description. GetAuditParameters takes header values from a lazily created BillOfMaterial helper
' and adds the component value from the item row. GetSequenceNumber picks the next AUSEQ under one
' item from both unsaved and stored attribute rows.
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Specification


    Public Class BillOfMaterialAttributes
        Inherits AttributeBase(Of RndvBomItemAu, RndvBomItem)


        ''' <summary>
        ''' Created on first use by the BillOfMaterial property and reused for the rest of this
        ''' instance's life, sharing its session.
        ''' </summary>
        Private _mBom As BillOfMaterial = Nothing
        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Public ReadOnly Property BillOfMaterial As BillOfMaterial
            Get
                If IsNothing(_mBom) Then
                    _mBom = New BillOfMaterial(Session)
                End If
                Return _mBom
            End Get
        End Property

        Public Overloads Sub AssignAttribute(aBomItemHeaderDto As BillOfMaterialItemHeaderDTO, aAttributeDTO As AttributeDTO)

        End Sub

        Protected Overrides Function GetAddedState(aEntityObject As Object) As AttributeAuditDetails
            Dim lBomAuditDetails = New AttributeAuditDetails

            ' An object of another type leaves Values unset, but the record still gets its action
            ' text below.
            Dim lBomEntity = TryCast(aEntityObject, RndvBomItemAu)
            If Not IsNothing(lBomEntity) Then
                lBomAuditDetails.Values = GetAuditParameters(lBomEntity)
            End If

            lBomAuditDetails.What = What.AddBomAttribute.GetDescription()

            Dim lOriginalDetails = lBomAuditDetails

            Return lOriginalDetails
        End Function

        Protected Overrides Function GetDeletedState(aEntityObject As Object) As AttributeAuditDetails
            Dim lBomAuditDetails = New AttributeAuditDetails

            Dim lBomEntity = TryCast(aEntityObject, RndvBomItemAu)
            If Not IsNothing(lBomEntity) Then
                lBomAuditDetails.Values = GetAuditParameters(lBomEntity)
            End If

            lBomAuditDetails.What = What.DeleteBomAttribute.GetDescription()

            Dim lOriginalDetails = lBomAuditDetails

            Return lOriginalDetails
        End Function

        Protected Overrides Function GetSequenceNumber(aParentInstance As RndvBomItem) As Decimal


            Dim lNewSequenceNumber As Decimal
            ' Local holds entities tracked by the context, including ones added but not yet saved,
            ' so several attributes added in one session each get a distinct number.
            Dim lDtoHierarchyPath = Session.Context.RndvBomItemAu.Local.Where(Function(aX) aX.SP = aParentInstance.SP AndAlso aX.SP_VERSION = aParentInstance.SP_VERSION AndAlso aX.ICNODE = aParentInstance.ICNODE AndAlso aX.IINODE = aParentInstance.IINODE _
            AndAlso aX.LO = aParentInstance.LO AndAlso aX.ALTERNATIVE = aParentInstance.ALTERNATIVE AndAlso aX.BOM_USAGE = aParentInstance.BOM_USAGE AndAlso aX.ITEM_NUMBER = aParentInstance.ITEM_NUMBER).ToList()


            ' Stored rows are appended as well; a row that is both tracked and stored may appear
            ' twice, which does not change the maximum.
            lDtoHierarchyPath.AddRange((From aX In Session.Context.RndvBomItemAu Where aX.SP = aParentInstance.SP AndAlso aX.SP_VERSION = aParentInstance.SP_VERSION AndAlso aX.ICNODE = aParentInstance.ICNODE AndAlso aX.IINODE = aParentInstance.IINODE _
       AndAlso aX.LO = aParentInstance.LO AndAlso aX.ALTERNATIVE = aParentInstance.ALTERNATIVE AndAlso aX.BOM_USAGE = aParentInstance.BOM_USAGE AndAlso aX.ITEM_NUMBER = aParentInstance.ITEM_NUMBER).ToList())

            ' For example, stored AUSEQ values 1 and 2 plus an unsaved 3 give 4; with no rows at
            ' all the sequence starts at 1.
            If Not lDtoHierarchyPath.Any() Then

                lNewSequenceNumber = Decimal.One

            Else
                lNewSequenceNumber = lDtoHierarchyPath.Select(Function(aX) aX.AUSEQ).Max() + Decimal.One
            End If


            Return lNewSequenceNumber
        End Function


        Protected Overrides Function GetUpdatedState(aEntityObject As Object) As AttributeAuditDetails
            Dim lBomAuditDetails = New AttributeAuditDetails

            Dim lBomEntity = TryCast(aEntityObject, RndvBomItemAu)
            If Not IsNothing(lBomEntity) Then
                lBomAuditDetails.Values = GetAuditParameters(lBomEntity)
            End If

            lBomAuditDetails.What = What.UpdateBomAttribute.GetDescription()

            Dim lOriginalDetails = lBomAuditDetails

            Return lOriginalDetails
        End Function

        Private Function GetAuditParameters(aEntity As RndvBomItemAu) As Dictionary(Of String, Object)
            ' The header parameters are keyed without the alternative and item number, which only
            ' the item lookup below uses.
            Dim aParameters = BillOfMaterial.GetAuditParameters(aEntity.SP, aEntity.SP_VERSION, aEntity.ICNODE, aEntity.IINODE, aEntity.LO, aEntity.BOM_USAGE)

            Dim lBom = Session.Context.RndvBomItem.FindFast(Session.Context, aEntity.SP, aEntity.SP_VERSION, aEntity.LO, aEntity.ALTERNATIVE, aEntity.BOM_USAGE, aEntity.ITEM_NUMBER, aEntity.ICNODE, aEntity.IINODE)

            ' Dictionary.Add throws if the header parameters already hold this key. When no item
            ' row is found, an empty string is recorded.
            aParameters.Add("COMPONENT_SP_VALUE", If(lBom IsNot Nothing, lBom.COMPONENT_SP_VALUE, String.Empty))

            Dim lOriginalDetails As Dictionary(Of String, Object) = aParameters
            Return lOriginalDetails
        End Function
    End Class


End Namespace
