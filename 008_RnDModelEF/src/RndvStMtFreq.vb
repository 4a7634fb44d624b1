' Maps a row with a six-part decimal key that holds frequency settings and last-scheduled values.
' Two settings persist as strings but are used through typed properties that convert on each
' access. As an IAuditable, it carries WHAT, its sequence numbers and a history switch, and
' HistoryTable ties it to RndvStHs.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums


<HistoryTable(GetType(RndvStHs))>
Public Class RndvStMtFreq
    Inherits BaseEntity
    Implements IEntity, IAuditable, IHasAuditableEntity

    <EntityKey(1)>
    Public Property ST As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    <EntityKey(3)>
    Public Property PR As Decimal
    <EntityKey(4)>
    Public Property PR_VERSION As Decimal
    <EntityKey(5)>
    Public Property MT As Decimal
    <EntityKey(6)>
    Public Property MT_VERSION As Decimal

    Private _FREQ_TP_STR As String
    ''' <summary>
    ''' The setter is Protected, so outside code changes this text only through FREQ_TP.
    ''' </summary>
    <Obsolete>
    Public Property FREQ_TP_STR As String
        Get
            Return _FREQ_TP_STR
        End Get
        Protected Set(value As String)
            _FREQ_TP_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Each read parses the stored string with EdmFunctions.ConvertFrequencyType, and each write
    ''' stores the enum's description, so both properties stay in step.
    ''' </summary>
    Public Property FREQ_TP As FrequencyType
        Get
            Return EdmFunctions.ConvertFrequencyType(FREQ_TP_STR)
        End Get
        Set(value As FrequencyType)
            FREQ_TP_STR = value.GetDescription()
        End Set
    End Property
    Public Property FREQ_VAL As Decimal
    Public Property FREQ_UNIT As String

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
    ''' <summary>
    ''' The stored text is the NullableBool's description, parsed back by
    ''' EdmFunctions.ConvertNullableBool.
    ''' </summary>
    Public Property INVERT_FREQ As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(INVERT_FREQ_STR)
        End Get
        Set(value As NullableBool)
            INVERT_FREQ_STR = value.GetDescription()
        End Set
    End Property
    Public Property LAST_SCHED As System.Nullable(Of DateTimeOffset)
    Public Property LAST_CNT As Decimal
    Public Property LAST_VAL As String


    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once the value equals the BOM_CLONE description, later assignments are ignored:
            ' setting BOM_CLONE and then anything else leaves BOM_CLONE.
            If mWHAT = Global.RnD.Common.Enums.What.BOM_CLONE.GetDescription() Then Return
            mWHAT = value
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    ''' <summary>
    ''' Defaults to True, so a new instance has history enabled until a caller turns it off.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
    ''' <summary>
    ''' Returns the instance itself, since it is its own IAuditable.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
