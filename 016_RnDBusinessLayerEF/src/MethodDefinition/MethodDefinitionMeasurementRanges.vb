' Adapts the generic measurement-range handling to method-definition rows by supplying audit state
' names and audit text. The audit text comes from a component attached only for that call. Once
' components receive real ids, locally tracked cells that still hold negative temporary ids are
' rewritten to those ids.
#Region "Libraries"

Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.MeasurementRanges
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Model.EF
Imports RnD.Security
Imports System.Data.Entity

#End Region

Namespace MethodDefinition

    Public Class MethodDefinitionMeasurementRanges
        Inherits MeasurementRangesBase(Of RndvMtMr, RndvMt)

#Region "Constructor"

        Friend Sub New(ByVal aSession As Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection))
            MyBase.New(aSession)
        End Sub

#End Region

#Region "MeasurementRangesBase Overrides"

        Protected Overrides Function GetUpdatedState() As String
            Return What.SDL_UPDATED.ToString()
        End Function

        Protected Overrides Function GetAddedState() As String
            Return What.MethodDefMeasurementRangeAdded.ToString()
        End Function

        Protected Overrides Function GetDeletedState() As String
            Return What.SDL_DELETED.ToString()
        End Function

        Protected Overrides Sub SetWatDescription(ByVal aEntity As Global.RnD.Common.History.IAuditable, ByVal aMeasurementRangesDTO As ComponentDTO)

            Dim lEntityMeas As RndvMtMr = CType(aEntity, Global.RnD.Model.EF.RndvMtMr)
            ' A component built from the DTO's id and name is attached so the audit description
            ' can be formed from it, then cleared right after.
            lEntityMeas.RndvCp = New RndvCp() With {.CP = aMeasurementRangesDTO.ID.Value, .SHORT_DESC = aMeasurementRangesDTO.ComponentName}

            aEntity.SetAuditWhatDescription(aEntity.WHAT, Session, Nothing, Nothing)

            lEntityMeas.RndvCp = Nothing

        End Sub

        Protected Overrides Sub OnComponentIdsGenerated(ByVal aIdsMapping As Dictionary(Of Decimal, Decimal))

            ' Only cells already tracked locally with a negative CP are remapped, so CP -3 with
            ' mapping -3→57 becomes 57. A negative CP missing from the mapping throws.
            For Each lCell As Global.RnD.Model.EF.RndvMtCell In Me.Session.Context.RndvMtCell.Local.Where(Function(lCell1 As Global.RnD.Model.EF.RndvMtCell) lCell1.CP.HasValue AndAlso lCell1.CP.Value < 0).Select(Function(lCell1 As Global.RnD.Model.EF.RndvMtCell) lCell1)
                lCell.CP = aIdsMapping(lCell.CP.Value)
            Next

        End Sub

#End Region

    End Class

End Namespace
