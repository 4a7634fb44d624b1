' Describes a stored periodicity record for a checked device, keyed by device, PP and PR
' identifiers with their versions and by context keys, and tracks its changes through history. The
' class attributes link it to the RndvStHs history table and to RndvStPrFreqHsDetails, where each
' row holds one changed property with its old and new text. Enum-valued fields are stored as
' description strings and converted again on each read through EdmFunctions. The WHAT, TR_SEQ and
' EV_SEQ fields tie a change to an event, and the detail rows repeat TR_SEQ and EV_SEQ as their
' fixed key part.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

''' <summary>
''' Интервалы условий (периоритеты,  объморные задания)
''' </summary>
''' <remarks></remarks>
<HistoryTable(GetType(RndvStHs)), HistoryDetails(GetType(RndvStPrFreqHsDetails))>
Public Class RndvStPrFreq
    Inherits BaseEntity
    Implements IEntityWithContext
    Implements IEntity, IAuditable, IHasAuditableEntity, IConfigurationalEntityWithContext
    ''' <summary>
    ''' History is switched on for every new instance, so changes are tracked unless a caller sets
    ''' EnableHistory to False afterwards.
    ''' </summary>
    Public Sub New()
        EnableHistory = True
    End Sub
#Region "Свойства"

#Region "Свойства проверяемого устройства"
    ''' <summary>
    ''' The EntityKey orders build the composite key: device and version, PP and PP_VERSION, then PR
    ''' and PR_VERSION at orders 11 and 12.
    ''' </summary>
    <EntityKey(1)> Public Property ST As Decimal
    <EntityKey(2)> Public Property VERSION As Decimal
    <EntityKey(3)> Public Property PP As Decimal
    <EntityKey(4)> Public Property PP_VERSION As Decimal
#End Region
#Region "Контекст"
    Public Property [CONTEXT] As Decimal Implements IEntityWithContext.CONTEXT, IConfigurationalEntityWithContext.CONTEXT
    Public Property [CONTEXT_KEY1] As String Implements IHasContextKeys.CONTEXT_KEY1
    Public Property [CONTEXT_KEY2] As String Implements IHasContextKeys.CONTEXT_KEY2
    Public Property [CONTEXT_KEY3] As String Implements IHasContextKeys.CONTEXT_KEY3
    Public Property [CONTEXT_KEY4] As String Implements IHasContextKeys.CONTEXT_KEY4
    Public Property [CONTEXT_KEY5] As String Implements IHasContextKeys.CONTEXT_KEY5
#End Region

#Region "Свойства периодичности"
    ' !!!Важно.Дозволено менять описание
    <EntityKey(11)> Public Property PR As Decimal
    <EntityKey(12)> Public Property PR_VERSION As Decimal
#Region "Период"

    Private _FREQ_TP_STR As String

    ''' <summary>
    ''' Anyone can read the stored string, but only this class or a subclass can write it, so
    ''' outside code sets the value through FREQ_TP.
    ''' </summary>
    <Obsolete> Public Property FREQ_TP_STR As String
        Get
            Return _FREQ_TP_STR
        End Get
        Protected Set(value As String)
            _FREQ_TP_STR = value
        End Set
    End Property

    Public Property FREQ_TP As FrequencyType
        Get
            ' Each read parses the stored description again and nothing is cached, so the string
            ' is the only place the value lives.
            Return EdmFunctions.ConvertFrequencyType(FREQ_TP_STR)
        End Get
        Set(value As FrequencyType)
            ' Writing stores the enum's description text, which the getter above converts back
            ' into a FrequencyType.
            FREQ_TP_STR = value.GetDescription()
        End Set
    End Property

    Public Property FREQ_VAL As Decimal
    Public Property FREQ_UNIT As String
#End Region

#Region "Инверсия"
    Private _INVERT_FREQ_STR As String

    <Obsolete>
    Public Property INVERT_FREQ_STR As String
        Get
            Return _INVERT_FREQ_STR
        End Get
        Protected Set(value As String)
            _INVERT_FREQ_STR = value
        End Set
    End Property

    Public Property INVERT_FREQ As NullableBool
        Get
            ' Follows the same round trip as FREQ_TP, using the NullableBool description as the
            ' stored text.
            Return EdmFunctions.ConvertNullableBool(INVERT_FREQ_STR)
        End Get
        Set(value As NullableBool)
            INVERT_FREQ_STR = value.GetDescription()
        End Set
    End Property

#End Region
#End Region

#Region "Последнее событие"
    Public Property LAST_SCHED As Nullable(Of DateTimeOffset)
    Public Property LAST_CNT As Decimal
    Public Property LAST_VAL As String
#End Region
#Region "Событие"
    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the description of What.ВнешнОбъем, every later assignment is
            ' silently ignored, so that event kind cannot be overwritten, while any other value
            ' can still be replaced.
            If mWHAT <> Global.RnD.Common.Enums.What.ВнешнОбъем.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
#End Region

#End Region
#Region "Расширение интерфейса IHisAuditable"
    Public Property EnableHistory As Boolean Implements Common.History.IAuditable.EnableHistory


    ''' <summary>
    ''' Returns the entity itself, so the auditable fields are read directly from this object.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
#End Region
    Public Overrides Function ToString() As String
        ' The text form comes from RnDConnection.GetStringFunction, the same call the detail class
        ' uses.
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

''' <summary>
''' Holds one row per changed property in a history entry. The key fields mirror the entity's but
''' are nullable, while TR_SEQ and EV_SEQ are required and tie the row to its event.
''' </summary>
Public Class RndvStPrFreqHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity
#Region "PK"
    ''' <summary>Ссылка на проверяемое устройство</summary>
    ''' <remarks>Это одина из составляющих PK</remarks>
    Public Property ST As Nullable(Of Decimal)

    ''' <summary>Версия проверяемого устройства</summary>
    Public Property VERSION As Nullable(Of Decimal)

    Public Property PP As Nullable(Of Decimal)

    Public Property PP_VERSION As Nullable(Of Decimal)

    Public Property [CONTEXT] As Nullable(Of Decimal)

    Public Property [CONTEXT_KEY1] As String

    Public Property [CONTEXT_KEY2] As String
    Public Property [CONTEXT_KEY3] As String
    Public Property [CONTEXT_KEY4] As String
    Public Property [CONTEXT_KEY5] As String

    Public Property PR As Nullable(Of Decimal)
    Public Property PR_VERSION As Nullable(Of Decimal)

    ''' <summary>Неизменяемая часть ключа</summary>
    Public Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ
    ''' <summary>Неизменяемая часть ключа</summary>
    Public Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ
#End Region
    ''' <summary>
    ''' Измененное поле
    ''' </summary>
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    ''' <summary>
    ''' Старое значение
    ''' </summary>
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE

    ''' <summary>
    ''' Новое значение
    ''' </summary>
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
