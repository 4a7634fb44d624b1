Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.MultiLang
Imports RnD.BusinessLayer.EF.Navigable

Namespace PlateType
    Public Class PlateTypeAttributes : Inherits AttributeBase(Of RndvPltAu, RndvPlt) : Implements IPlateTypeAttributes


        Friend Sub New(aSession As Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)

        End Sub

        Friend Function GetHeaders(aPlateTypeId As Decimal?, aPlateTypeVersion As Decimal?) As IQueryable(Of AttributeDTO) _
                                                Implements IPlateTypeAttributes.GetHeaders

            Dim lEntities As List(Of AttributeDTO)
            Dim lRndvPlt As RndvPlt

            ' A missing plate type is a business error, because the loop reads its attribute
            ' collection directly.
            lRndvPlt = Session.Context.RndvPlt.FindFast(Session.Context, aPlateTypeId, aPlateTypeVersion)

            If lRndvPlt Is Nothing Then
                Throw New RnD.Common.Exceptions.BusinessException(GetTranslatedException("PlateTypeNotFound"))
            End If

            lEntities = New List(Of AttributeDTO)

            ' Ordering by AUSEQ returns the attributes in sequence order.
            For Each lRndvPltAu In lRndvPlt.RndvPltAu.OrderBy(Function(x) x.AUSEQ)

                Dim lRndvAu As RndvAu
                Dim lAu As AttributeDTO

                lRndvAu = New NavigableRndvPltAu(Session, lRndvPltAu, True).RndvAu

                lAu = GetAssociatedAttributeEntity(lRndvAu, lRndvPltAu)
                lAu.ParentId = aPlateTypeId
                lAu.ParentVersion = aPlateTypeVersion

                lEntities.Add(lAu)

            Next

            ' The list is already in memory, so further query operators on the result run in
            ' memory, not against the database.
            Return lEntities.AsQueryable

        End Function

        ''' <summary>
        ''' The entity object is not used, so every edit gets the same audit text.
        ''' </summary>
        Protected Friend Overrides Function GetUpdatedState(aEntityObject As Object) As AttributeAuditDetails

            Return New AttributeAuditDetails With {
                .What = Global.RnD.Common.Enums.What.PlateTypeAttributeUpdated.GetDescription()}

        End Function

        Protected Friend Overrides Function GetAddedState(aEntityObject As Object) As AttributeAuditDetails

            Return New AttributeAuditDetails With {
                .What = Global.RnD.Common.Enums.What.PlateTypeUsingAttribute.GetDescription()}

        End Function

        Protected Friend Overrides Function GetDeletedState(aEntityObject As Object) As AttributeAuditDetails

            Return New AttributeAuditDetails With {
                .What = Global.RnD.Common.Enums.What.PlateTypeAttributeRemoved.GetDescription()}

        End Function

        ''' <summary>
        ''' Returns a number which can be used as the seq number. 
        ''' 
        ''' New attributes will be added to the end of the list of existing attributes
        ''' 
        ''' The call should be aware of any uncommitted attributes which have been added/deleted at the plate level - hence the 
        ''' use of the local collections to calculate the max seq number.
        ''' </summary>
        Protected Overrides Function GetSequenceNumber(aParentInstance As RndvPlt) As Decimal

            'Check if there are any local attributes which have already been added to this PT 
            Dim lLocalAttributes As List(Of RndvPltAu) =
                    (From x In Session.Context.RndvPltAu.Local
                     Where x.PT = aParentInstance.PT AndAlso x.VERSION = aParentInstance.VERSION).ToList

            ' Saved rows are also read from the database, so rows not yet loaded still count. A
            ' row in both sets appears twice, which leaves the maximum unchanged.
            lLocalAttributes.AddRange((From x In Session.Context.RndvPltAu
                    Where x.PT = aParentInstance.PT AndAlso
                               x.VERSION = aParentInstance.VERSION).ToList)

            ' Otherwise the number follows the highest one. For example, sequences 1, 2 and 5 give
            ' 6, and gaps are not filled.
            If Not lLocalAttributes.Any Then   'There are no local attributes yet on this instance so return 1
                Return 1
            End If

            'There are local attributes so get the max seq number
            Return lLocalAttributes.Select(Function(aX) aX.AUSEQ).Max + 1

        End Function

    End Class
End Namespace
