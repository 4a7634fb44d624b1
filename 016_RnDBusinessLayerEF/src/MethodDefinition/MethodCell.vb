' Reads method-cell header data and lists the components that can be assigned to a cell, using the
' session's data context. GetHeader loads one header row by method id, version and cell, maps it
' with CustomMapper and normalizes its validation-function description through the session's
' resolver. GetAssignableComponents queries components reachable from the cell-level equipment
' types and, only when that finds none, repeats the query with the method-level types. Both passes
' share GetComponents, which turns a predicate over equipment-type links into a component list.
Imports System.Linq.Expressions

Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF

Namespace MethodDefinition

    Public Class MethodCell
        Inherits BusinessObject
        Implements RnD.BusinessLayer.Interfaces.IMethodCell

        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Public Function GetHeader(aMethodCellId As Decimal, aMethodCellVersion As Decimal, aCell As Decimal) As MethodCellHeaderDTO Implements BusinessLayer.Interfaces.IMethodCell.GetHeader
            Dim lHeader = Session.Context.RndvMtCell.Where(Function(lUvmtcell) lUvmtcell.MT = aMethodCellId AndAlso lUvmtcell.VERSION = aMethodCellVersion _
                                                    AndAlso lUvmtcell.CELL = aCell).Select(CustomMapper.RndvMtCell_Dto).FirstOrDefault()

            ' The description is normalized against validation functions typed for method cells,
            ' so the header shows it in the resolver's canonical form.
            lHeader.ValidationFunction = Session.CustomFunctionResolver.NormalizeCustomFunctionShortDescription(Of Global.RnD.CustomFunctionTypes.IValidationFunction(Of Global.RnD.Model.IMethodCell))(lHeader.ValidationFunction)

            Return lHeader
        End Function

        Public Function GetAssignableComponents(aEquipmentTypes As EquipmentTypeIdsDTO) As List(Of ComponentDTO) Implements BusinessLayer.Interfaces.IMethodCell.GetAssignableComponents
            ' priority: MethodCell equipment types, 
            ' if there are no components based on MethodCell type then get components based on Method level equipment

            Dim lResult As List(Of ComponentDTO)

            Dim lEqEqTpExpression = DynamicQueryHelper.GetScanningExpression(Of RndvEqEqTp, Decimal?)(aEquipmentTypes.MethodCellEquipmentTypesIds.ToArray, AddressOf FindEqEqTpExpression)
            lResult = GetComponents(lEqEqTpExpression)

            ' A Nothing expression from the helper also ends up here, because GetComponents then
            ' returns an empty list, so the method-level types are tried as well.
            If lResult.Count = 0 Then
                lEqEqTpExpression = DynamicQueryHelper.GetScanningExpression(Of RndvEqEqTp, Decimal?)(aEquipmentTypes.MethodEquipmentTypesIds.ToArray, AddressOf FindEqEqTpExpression)
                lResult = GetComponents(lEqEqTpExpression)
            End If

            Return lResult
        End Function

        ''' <summary>
        ''' Per-id callback for the scanning helper, matching an equipment-type link whose EQ_TP
        ''' equals the given id.
        ''' </summary>
        Private Shared Function FindEqEqTpExpression(aEquipmentType As Decimal?) As Expression(Of Func(Of RndvEqEqTp, Boolean))
            Return Function(x) x.EQ_TP = aEquipmentType.Value
        End Function

        Private Function GetComponents(lExpression As Expression(Of Func(Of RndvEqEqTp, Boolean))) As List(Of ComponentDTO)
            Dim lComponents As New List(Of ComponentDTO)

            If lExpression IsNot Nothing Then

                Dim lEquipmentTypes = Session.Context.RndvEqEqTp.Where(lExpression)
                ' Follows each matching link to its equipment and that equipment's RndvEqMr rows,
                ' collecting their CP component ids.
                Dim lComponentIds = lEquipmentTypes.SelectMany(Function(x) x.RndvEq.RndvEqMr).Select(Function(x) x.CP)

                ' Selecting from RndvCp with Contains yields each component row once, even when
                ' several equipment items lead to it.
                Dim lResult = (From x As RndvCp In Session.Context.RndvCp
                               Where lComponentIds.Contains(x.CP)
                               Select New ComponentDTO With {.ComponentName = x.SHORT_DESC, .ID = x.CP}).ToList

                lComponents = lResult
            End If

            Return lComponents
        End Function

    End Class

End Namespace
