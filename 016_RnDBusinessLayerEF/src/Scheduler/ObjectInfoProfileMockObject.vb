' Holds scheduling-frequency values and satisfies the language-entity contract without keeping any
' language data. The frequency members are plain stored properties. FREQ_TP starts as Always and
' EnableHistory starts False, so an instance that sets nothing reads as an always-applicable
' assignment without history. The language members do nothing.
Imports RnD.Common.AssignmentFrequency
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Namespace Scheduler
  Public Class ObjectInfoProfileMockObject
    Implements IHasAssignmentFrequency, IHasLanguageEntity

    Public Property FREQ_TP As FrequencyType = FrequencyType.Always Implements IHasAssignmentFrequency.FREQ_TP
    Public Property FREQ_VAL As Decimal Implements IHasAssignmentFrequency.FREQ_VAL
    Public Property FREQ_UNIT As String Implements IHasAssignmentFrequency.FREQ_UNIT
    Public Property INVERT_FREQ As NullableBool Implements IHasAssignmentFrequency.INVERT_FREQ
    Public Property LAST_SCHED As DateTimeOffset? Implements IHasAssignmentFrequency.LAST_SCHED
    Public Property LAST_CNT As Decimal Implements IHasAssignmentFrequency.LAST_CNT
    Public Property LAST_VAL As String Implements IHasAssignmentFrequency.LAST_VAL
    Public Property WHAT As String Implements IHasAssignmentFrequency.WHAT
    Public Property TR_SEQ As Decimal Implements IHasAssignmentFrequency.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IHasAssignmentFrequency.EV_SEQ
    Public Property EnableHistory As Boolean = False Implements IHasAssignmentFrequency.EnableHistory
    Property WHAT_DESCRIPTION() As String Implements IHasAssignmentFrequency.WHAT_DESCRIPTION


    ''' <summary>
    ''' The getter always returns Nothing and the setter discards its value, so an assigned delegate
    ''' cannot be read back.
    ''' </summary>
    Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate
      Get
        Return Nothing
      End Get
      Set(value As AddLanguageInstance)
      End Set
    End Property
    ''' <summary>
    ''' Never assigned, so it stays Nothing; callers that enumerate it must check for that first.
    ''' </summary>
    ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView

    ''' <summary>
    ''' Intentionally empty, so attached entities are not kept and LanguageView does not change.
    ''' </summary>
    Public Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity

    End Sub

  End Class
End Namespace
