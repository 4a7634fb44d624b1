' Manages well type records in the RndvWellType set of the session's context: it reads one as a
' DTO, builds a new DTO with a fresh sequence id, lists sample well types, saves edits and
' deletes. Saving compares the new DTO with the old one and touches the context only when they
' differ. It then either applies just the changed properties to the stored entity or inserts a new
' row, rejecting a description another well type already uses, ignoring case. Deleting refuses
' while any plate well references the type and also removes its audit and audit detail rows.
Imports KellermanSoftware.CompareNetObjects
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities.CompareObjectsUtils
Imports RnD.BusinessLayer.Interfaces.PlateType
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Security

Namespace PlateType

    Public Class WellType
        Inherits BusinessObject
        Implements IWellType

        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

#Region "Public interface"

        Public Function GetFull(aWellType As Decimal?) As WellTypeDTO Implements IWellType.GetFull
            ' SingleOrDefault gives Nothing when no row has this WELL_TP and throws if more than
            ' one row does.
            Return Session.Context.RndvWellType.Where(Function(lWellType) lWellType.WELL_TP = aWellType).Select(Of WellTypeDTO)(BusinessLayer.EF.Common.CustomMapper.RndvWellType_Dto).SingleOrDefault
        End Function

        Friend Function CreateWellType() As WellTypeDTO Implements IWellType.CreateWellType
            Dim newWellType As New WellTypeDTO
            ' The defaults (sequence id, LOG_HS true, green style) are set on a throwaway entity
            ' and mapped, so they pass through the same mapping as stored rows; nothing is added
            ' to the context.
            Common.CustomMapper.Map(New RndvWellType() With {.WELL_TP = SequenceGenerator.GetSequence(Of RndvWellType)(), .LOG_HS = NullableBool.True, .STYLE = "COLOR:green;"}, newWellType)
            Return newWellType
        End Function

        Friend Function GetSampleWellType() As List(Of Decimal) Implements IWellType.GetSampleWellType
            Return Session.Context.RndvWellType.Where(Function(x) x.ASSIGNMENT_OBJ_TP = "Sample").Select(Function(x) x.WELL_TP).ToList
        End Function

        Friend Sub UpdateWellType(aNewWellType As WellTypeDTO, aOldWellType As WellTypeDTO) Implements IWellType.UpdateWellType

            Dim comparer As CompareLogic = GetObjectComparer(GetType(WellTypeDTO))

            'Set identifier for new well type to guarantee uniqueness
            If aNewWellType.ID = 0 Then
                ' An unsaved DTO gets its id before comparing. If the old DTO also had ID 0, the
                ' ids now differ, so the record path always runs and the insert is treated as an
                ' update of the old DTO.
                aNewWellType.ID = SequenceGenerator.GetSequence(Of RndvWellType)()
            End If

            Dim cr As ComparisonResult = comparer.Compare(aNewWellType, aOldWellType)

            ' With no differences the method does no database work at all.
            If cr.Differences.Any Then
                UpdateWellTypeRecord(aNewWellType, cr, aOldWellType)
            End If
        End Sub

#Region "Private methods"

        Private Sub UpdateWellTypeRecord(aWellTypeDto As WellTypeDTO, aComparisonResult As ComparisonResult, aOldWellType As WellTypeDTO)

            Dim lRndvResTp As RndvWellType = Session.Context.RndvWellType.FindFast(Session.Context, aWellTypeDto.ID)
            If lRndvResTp Is Nothing Then

                ' If the row is not stored and the ids match, it is a plain creation. If the ids
                ' differ, the old DTO is passed so the new row's audit text describes an update.
                If aWellTypeDto.ID = aOldWellType.ID Then
                    InsertWellType(aWellTypeDto)
                Else
                    InsertWellType(aWellTypeDto, aOldWellType)
                End If
            Else
                Dim lOldWellTypeDto As New WellTypeDTO
                Common.CustomMapper.Map(lRndvResTp, lOldWellTypeDto)
                ' Only the properties that differed in the comparison are written onto the DTO
                ' built from the stored row, so all other columns keep their stored values.
                aComparisonResult.SetObjectDifferenceOnly(lOldWellTypeDto)
                Common.CustomMapper.Map(lOldWellTypeDto, lRndvResTp)
                ' The update path stores the enum name via ToString, while inserts store
                ' GetDescription.
                lRndvResTp.WHAT = What.WellTypeUpdated.ToString
                Session.Context.Entry(lRndvResTp).CurrentValues.SetValues(lRndvResTp)
            End If
        End Sub

        Private Sub InsertWellType(aNewWellTypeDto As WellTypeDTO, Optional aOldWellTypeDto As WellTypeDTO = Nothing)
            Dim lNewWellType As New RndvWellType
            Common.CustomMapper.Map(aNewWellTypeDto, lNewWellType)

            If aOldWellTypeDto Is Nothing Then
                lNewWellType.WHAT = What.WellTypeCreated.GetDescription()
            Else
                lNewWellType.WHAT = What.WellTypeUpdated.GetDescription()
                Dim lNewPlateTypeDto As New RndvWellType
                Common.CustomMapper.Map(aOldWellTypeDto, lNewPlateTypeDto)
                lNewWellType.SetAuditWhatDescription(lNewWellType.WHAT, Session, lNewPlateTypeDto, Nothing)
            End If

            ' Case-insensitive uniqueness check that skips the row's own WELL_TP. It runs before
            ' AddFast, so a duplicate is never added.
            If Session.Context.RndvWellType.Where(Function(lPlt) lPlt.DESCRIPTION.ToLower() = lNewWellType.DESCRIPTION.ToLower() AndAlso lPlt.WELL_TP <> lNewWellType.WELL_TP).Any() Then
                Throw New RnD.Common.Exceptions.BusinessException([String].Format(GetTranslatedException("SameObjectShortDesc")))
            End If

            Session.Context.RndvWellType.AddFast(Session.Context, lNewWellType)
        End Sub

        Friend Sub RemoveWellType(aWellType As Decimal?) Implements IWellType.RemoveWellType
            ' A Nothing argument makes the call do nothing, without an error.
            If aWellType.HasValue = True Then
                ' A well type still placed on any plate well cannot be deleted.
                If Session.Context.RndvPltWell.Where(Function(x) x.WELL_TP.Value = aWellType.Value).Count > 0 Then
                    Throw New RnD.Common.Exceptions.BusinessException(GetTranslatedException("WellTypeUsed"))
                End If
                Dim plateType As RndvWellType = Session.Context.RndvWellType.Where(Function(x) x.WELL_TP = aWellType.Value).FirstOrDefault()
                If plateType IsNot Nothing Then
                    Session.Context.RndvWellType.Remove(plateType)
                    ' History rows for the type are removed together with the type itself.
                    RemoveAuditForWellType(aWellType)
                Else
                    Throw New RnD.Common.Exceptions.BusinessException(GetTranslatedException("WellTypeNotFound"))
                End If
            End If
        End Sub

        Private Sub RemoveAuditForWellType(aWellType As Decimal?)
            If aWellType.HasValue = True Then
                ' Both the audit rows and their detail rows are matched by WELL_TP and removed in
                ' one RemoveRange each.
                Dim wellTypeAudits As List(Of RndvWellTypeHs) = Session.Context.RndvWellTypeHs.Where(Function(x) x.WELL_TP = aWellType.Value).ToList()
                If wellTypeAudits.Count > 0 Then
                    Session.Context.RndvWellTypeHs.RemoveRange(wellTypeAudits)
                End If
                Dim wellTypeDetAuds As List(Of RndvWellTypeHsDetails) = Session.Context.RndvWellTypeHsDetails.Where(Function(x) x.WELL_TP = aWellType.Value).ToList()
                If wellTypeDetAuds.Count > 0 Then
                    Session.Context.RndvWellTypeHsDetails.RemoveRange(wellTypeDetAuds)
                End If
            End If
        End Sub

#End Region


#End Region

    End Class
End Namespace
