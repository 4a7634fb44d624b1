' Supplies the equipment-specific parts of the generic measurement-range base, which is typed on
' the range entity and the equipment entity: the audit state names for updated, added and deleted
' ranges, and the step that fills an entity's audit description.
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.MeasurementRanges
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Model.EF

Namespace Equipment

    Public Class EquipmentMeasurementRanges
        Inherits MeasurementRangesBase(Of RndvEqMr, RndvEq)

        Friend Sub New(aSession As Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Each state is the What enum member's name as text, so EquipmentMRUpdated yields
        ''' "EquipmentMRUpdated".
        ''' </summary>
        Protected Overrides Function GetUpdatedState() As String
            Return What.EquipmentMRUpdated.ToString
        End Function

        Protected Overrides Function GetAddedState() As String
            Return What.EquipmentMRAdded.ToString
        End Function

        Protected Overrides Function GetDeletedState() As String
            Return What.EquipmentMRDeleted.ToString
        End Function

        ''' <summary>
        ''' A temporary RndvCp is built from only the DTO's ID and ComponentName so that
        ''' SetAuditWhatDescription can read the component. It is cleared afterwards so the entity
        ''' does not keep this unsaved object.
        ''' </summary>
        Protected Overrides Sub SetWatDescription(aEntity As IAuditable, aMeasurementRangesDTO As ComponentDTO)
            DirectCast(aEntity, RndvEqMr).RndvCp = New RndvCp With {
                    .CP = aMeasurementRangesDTO.ID.Value,
                    .SHORT_DESC = aMeasurementRangesDTO.ComponentName
                }

            aEntity.SetAuditWhatDescription(aEntity.WHAT, Session)

            'local cache is being used (EagerLoading)
            DirectCast(aEntity, RndvEqMr).RndvCp = Nothing
        End Sub

    End Class

End Namespace
