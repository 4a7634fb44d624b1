' Reads, validates and saves the constants assigned to one equipment version through the session's
' EF context, and stamps each row it touches with a WHAT action code. Update is the entry point
' for writes: it runs the sequence check, rejects repeated constant names, compares the new list
' with the old one, and calls Save only when they differ. Save pairs each new constant with a
' stored one by equipment id, version and constant name. Any old entry left unpaired is deleted.
' Constants whose ValueF changed go into one notification passed to the session's
' AddAfterSaveChangesNotification.
Imports KellermanSoftware.CompareNetObjects
Imports Ninject
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.DALC
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Equipment
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Attributes.Exceptions
Imports RnD.Common.Attributes.Licenses
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.Messages.Interfaces.Data
Imports RnD.Model
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports System.Data.Entity

Namespace Equipment
    <CustomLicense(BackgroundMonitor.LicenseModules.Equipment)>
    Public Class EquipmentConstants
        Inherits RnD.BusinessLayer.EF.Base.BusinessObject
        Implements IEquipmentConstants

        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)

        End Sub

        ''' <summary>
        ''' Filtering and DTO mapping are translated into the query, and AsEnumerable makes the
        ''' Sequence ordering run in memory on the mapped DTOs.
        ''' </summary>
        Public Function GetAssignedConstants(ByVal aEquipmentId As Decimal, ByVal aEquipmentVersion As Decimal) As IEnumerable(Of EquipmentConstantDTO) Implements IEquipmentConstants.GetAssignedConstants
            Return Me.Session.Context.RndvEqCt.Where(Function(aEqCt) aEqCt.EQ = aEquipmentId AndAlso aEqCt.VERSION = aEquipmentVersion) _
                                                   .Select(CustomMapper.RndvEqCt_DtoCompiled).AsEnumerable() _
                                                   .OrderBy(Function(x) x.Sequence)
        End Function

        ''' <summary>
        ''' Returns one DTO per input item, in input order. A constant not found still yields an
        ''' empty DTO instead of being skipped, so the output count always equals the input count.
        ''' </summary>
        Public Function GetConstants(ByVal aConstantIds As IEnumerable(Of EquipmentConstantDTO)) As IEnumerable(Of EquipmentConstantDTO) Implements IEquipmentConstants.GetConstants
            Dim lConstantDtos = New List(Of EquipmentConstantDTO)()

            For Each lDTO In aConstantIds
                ' EquipmentId and EquipmentVersion must be set, because .Value on an empty
                ' nullable throws.
                Dim lConstant = Me.Session.Context.RndvEqCt.FindFast(Session.Context, lDTO.EquipmentId.Value, lDTO.EquipmentVersion.Value, lDTO.Constant)
                Dim lConstantDto As New EquipmentConstantDTO()

                If lConstant IsNot Nothing Then
                    CustomMapper.Map(lConstant, lConstantDto)
                End If

                lConstantDtos.Add(lConstantDto)
            Next

            Return lConstantDtos
        End Function

        ''' <summary>
        ''' Returns Nothing when no row matches the equipment id, version and constant name.
        ''' </summary>
        Friend Function GetConstant(ByVal aEquipmentId As Decimal, ByVal aEquipmentVersion As Decimal, ByVal aConstant As String) As EquipmentConstantDTO
            Return Me.Session.Context.RndvEqCt.Where(Function(aEqCt) aEqCt.EQ = aEquipmentId AndAlso aEqCt.VERSION = aEquipmentVersion AndAlso aEqCt.CT = aConstant) _
                                                   .Select(CustomMapper.RndvEqCt_DtoCompiled).FirstOrDefault()
        End Function

        ''' <summary>
        ''' Returns True only when the comparer finds a difference and Save has run. The sequence
        ''' check runs before the comparison, so any change it makes to the new list counts as a
        ''' difference.
        ''' </summary>
        Friend Function Update(ByVal aNewConstants As List(Of EquipmentConstantDTO), ByVal aOldConstants As List(Of EquipmentConstantDTO)) As Boolean
            SequenceCalculator.VerifyAndUpdateSequences(aNewConstants.ToEnumerable(), True)

            Dim lComparer = CompareObjectsUtils.GetObjectComparer()
            ' Validation comes before the comparison, so a repeated name throws even when nothing
            ' else changed.
            ValidateConstants(aNewConstants)
            Dim lResult = lComparer.Compare(aNewConstants, aOldConstants)

            If lResult.Differences.Any() Then
                ' Save removes paired items from aOldConstants, so the caller's old list is
                ' changed by this call.
                Save(DirectCast(aNewConstants, IEnumerable(Of EquipmentConstantDTO)), aOldConstants)
                Return True
            End If

            Return False
        End Function

        Friend Sub SaveConstantResult(ByVal aConstant As EquipmentConstantDTO)
            Dim lOldConstant = Me.Session.Context.RndvEqCt.FindFast(Me.Session.Context, aConstant.EquipmentId, aConstant.EquipmentVersion, aConstant.Constant)

            ' A missing row is only logged. The caller gets no exception and no event is written.
            If lOldConstant Is Nothing Then
                Log.ErrorFormat("Equipment Constant {0} in Equipment {1} and Version {2} was not found", aConstant.Constant, aConstant.EquipmentId.Value, aConstant.EquipmentVersion.Value)
                Return
            End If

            'Mapping from DTO to BO 
            CustomMapper.Map(aConstant, lOldConstant)

            'Map private field value_s
            Dim lstrValueSfield As Reflection.FieldInfo = GetType(RndvEqCt).GetField("_VALUE_S_MAIN", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            ' The private backing field is written directly. If the field does not exist, GetField
            ' returns Nothing and the value is silently not written.
            If lstrValueSfield IsNot Nothing Then lstrValueSfield.SetValue(lOldConstant, aConstant.ValueS)

            ' AddConstant overwrites this with CtChanged after calling this method, so CtResult
            ' only remains for direct callers.
            lOldConstant.WHAT = What.CtResult.ToString()
            InsertEvent(lOldConstant.RndvEq, EventType.EquipmentConstantResultUpdated,
                        New CustomKeyValuePair(Of String, Object)(NameOf(RndvEqCt.EQ), lOldConstant.EQ),
                        New CustomKeyValuePair(Of String, Object)(NameOf(RndvEqCt.VERSION), lOldConstant.VERSION),
                        New CustomKeyValuePair(Of String, Object)(NameOf(RndvEqCt.CT), lOldConstant.CT)
            )
        End Sub

        Private Sub Save(ByVal aNewConstants As IEnumerable(Of EquipmentConstantDTO), ByVal aOldConstants As ICollection(Of EquipmentConstantDTO))
            Dim lConstantsWithValueChange As New List(Of EquipmentConstantDTO)()

            For Each lNewConstant In aNewConstants
                ' Pairs by equipment id, version and constant name. The .Value calls throw if
                ' either id is unset.
                Dim lStoredConstant = aOldConstants.FirstOrDefault(Function(aOldConstant) aOldConstant.EquipmentId.Value = lNewConstant.EquipmentId.Value AndAlso
                                  aOldConstant.EquipmentVersion.Value = lNewConstant.EquipmentVersion.Value AndAlso
                                  aOldConstant.Constant = lNewConstant.Constant)

                If lStoredConstant IsNot Nothing Then
                    ' Removing each paired entry leaves only the old constants absent from the new
                    ' list. Example: old {A, B}, new {B, C}: B is paired and removed, C is added,
                    ' and A is left over and deleted.
                    aOldConstants.Remove(lStoredConstant)

                    'If new constant value (Value_F) is different from the value before save (lStoredConstant.Value_F) then a ConstantValueChangeNotification is created for general use.
                    If lNewConstant.ValueF <> lStoredConstant.ValueF Then
                        lConstantsWithValueChange.Add(lNewConstant)
                    End If
                End If

                ' Runs for every new constant, paired or not. AddConstant decides between insert
                ' and update by looking in the context, not in the old list.
                AddConstant(lNewConstant)
            Next

            RemoveConstants(aOldConstants)
            AddConstantValueChangeNotifications(lConstantsWithValueChange)
        End Sub

        Private Sub AddConstant(ByVal aConstant As EquipmentConstantDTO)
            Dim lStoredConstant = Me.Session.Context.RndvEqCt.FindFast(Me.Session.Context, aConstant.EquipmentId, aConstant.EquipmentVersion, aConstant.Constant)

            ' Not in the context: a new entity is mapped from the DTO, added and marked CtAdd.
            ' Otherwise the stored row is updated through SaveConstantResult, which also writes
            ' the result event.
            If lStoredConstant Is Nothing Then
                Dim lNewEqCt = New RndvEqCt()
                CustomMapper.Map(aConstant, lNewEqCt)
                Me.Session.Context.RndvEqCt.AddFast(Me.Session.Context, lNewEqCt)
                lNewEqCt.WHAT = What.CtAdd.ToString()
            Else
                SaveConstantResult(aConstant)
                ' Replaces the CtResult code that SaveConstantResult just set.
                lStoredConstant.WHAT = What.CtChanged.ToString()
            End If
        End Sub

        Private Sub RemoveConstants(ByVal aOldConstants As IEnumerable(Of EquipmentConstantDTO))
            For Each lOldConstant In aOldConstants
                Dim lConstantToDelete = Me.Session.Context.RndvEqCt.FindFast(Me.Session.Context, lOldConstant.EquipmentId, lOldConstant.EquipmentVersion, lOldConstant.Constant)

                ' Constants already gone from the context are skipped without error.
                If lConstantToDelete IsNot Nothing Then
                    Me.Session.Context.RndvEqCt.RemoveFast(Me.Session.Context, lConstantToDelete)
                    ' WHAT is still set on the entity object after it is handed to RemoveFast.
                    lConstantToDelete.WHAT = What.CtDelete.ToString()
                End If
            Next
        End Sub

        Private Sub ValidateConstants(ByVal aConstants As IEnumerable(Of EquipmentConstantDTO))
            ' Fewer name groups than items means a name repeats. Example: names A, B, A give 2
            ' groups for 3 items, so this throws. The default string equality makes "A" and "a"
            ' different names.
            If (aConstants.GroupBy(Function(aConstant) aConstant.Constant).Count() < aConstants.Count()) Then
                Log.Error("An EquipmentConstant with the same name was added multiple times to the Equipment.")
                Throw New BusinessException(Me.GetTranslatedException("MultipleEquipmentConstants"))
            End If
        End Sub

        Private Sub AddConstantValueChangeNotifications(ByVal aConstantsWithValueChange As List(Of EquipmentConstantDTO))
            ' With no ValueF changes, no notification is queued at all.
            If aConstantsWithValueChange.Count <= 0 Then
                Return
            End If

            ' One notification carries the whole list of changed constants.
            Dim lNotification = New Notification() With {
                     .Data = aConstantsWithValueChange,
                     .NotificationType = NotificationType.AddContantChangeValue
                }

            Me.Session.AddAfterSaveChangesNotification(New MessageDispatcher.NotficationMessage() With {
                     .Notification = lNotification
                 })
        End Sub

        ''' <summary>
        ''' One logger is shared by all instances of the class.
        ''' </summary>
        Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(EquipmentConstants))
    End Class
End Namespace
