' An entity row exposed through IOutputTarget. It holds seven decimal coordinates, nullable SAVE_
' values, a CREATE_NEW string and REANALYSIS, and it is keyed by four decimals: SS_ID, WS_ID,
' ROW_ID and ID. The save type is stored only as a string in a private backing field. SAVE_TP
' converts that string to the SaveType enum when read and writes the enum's description back when
' set, so the enum and the string views always share one stored value. ToString is delegated to
' RnDConnection.GetStringFunction.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Public Class RndvScMeCellSpreadSheetCellOutput : Inherits BaseEntity
    Implements IEventRules, IEntity, Common.Interfaces.IOutputTarget

    ''' <summary>
    ''' Only storage for the save type; SAVE_TP_STR and SAVE_TP both read and write this field.
    ''' </summary>
    Private _SAVE_TP_STR As String

    Property SC As Decimal Implements Common.Interfaces.IOutputTarget.SC
    Property PG As Decimal Implements Common.Interfaces.IOutputTarget.PG
    Property PGNODE As Decimal Implements Common.Interfaces.IOutputTarget.PGNODE
    Property PA As Decimal Implements Common.Interfaces.IOutputTarget.PA
    Property PANODE As Decimal Implements Common.Interfaces.IOutputTarget.PANODE
    Property [ME] As Decimal Implements Common.Interfaces.IOutputTarget.[ME]
    Property MENODE As Decimal Implements Common.Interfaces.IOutputTarget.MENODE

    ''' <summary>
    ''' Key positions here start at 8. The seven coordinate properties above carry no EntityKey
    ''' attribute, so only these four decimals are marked as key.
    ''' </summary>
    <EntityKey(8)> Public Property SS_ID As Decimal
    <EntityKey(9)> Public Property WS_ID As Decimal
    <EntityKey(10)> Public Property ROW_ID As Decimal
    <EntityKey(11)> Public Property ID As Decimal

    Property SAVE_PG As Decimal? Implements Common.Interfaces.IOutputTarget.SAVE_PG
    Property SAVE_PGNODE As Decimal? Implements Common.Interfaces.IOutputTarget.SAVE_PGNODE
    Property SAVE_PP_VERSION As Decimal? Implements Common.Interfaces.IOutputTarget.SAVE_PP_VERSION

    Property SAVE_PA As Decimal? Implements Common.Interfaces.IOutputTarget.SAVE_PA
    Property SAVE_PANODE As Decimal? Implements Common.Interfaces.IOutputTarget.SAVE_PANODE
    Property SAVE_PR_VERSION As Decimal? Implements Common.Interfaces.IOutputTarget.SAVE_PR_VERSION

    Property SAVE_ME As Decimal? Implements Common.Interfaces.IOutputTarget.SAVE_ME
    Property SAVE_MENODE As Decimal? Implements Common.Interfaces.IOutputTarget.SAVE_MENODE
    Property SAVE_MT_VERSION As Decimal? Implements Common.Interfaces.IOutputTarget.SAVE_MT_VERSION

    Property SAVE_IDNODE As Decimal? Implements Common.Interfaces.IOutputTarget.SAVE_IDNODE
    Property SAVE_REANALYSIS As Decimal? Implements Common.Interfaces.IOutputTarget.SAVE_REANALYSIS

    Public Property CREATE_NEW As String Implements Common.Interfaces.IOutputTarget.CREATE_NEW
    Public Property UNIT As String
    ''' <summary>
    ''' Obsolete, and the setter is protected, so code outside the class hierarchy can read the raw
    ''' string but must assign through SAVE_TP.
    ''' </summary>
    <Obsolete>
    Public Property SAVE_TP_STR As String
        Get
            Return _SAVE_TP_STR
        End Get
        Protected Set(value As String)
            _SAVE_TP_STR = value
        End Set
    End Property

    Public Property SAVE_TP As SaveType Implements Common.Interfaces.IOutputTarget.SAVE_TP
        Get
            ' Derived on every read by passing the stored string to EdmFunctions.ConvertSaveType;
            ' no enum value is cached.
            Return Enums.EdmFunctions.ConvertSaveType(SAVE_TP_STR)
        End Get
        Set(value As SaveType)
            ' Stores the enum's description text, not its name or number. Reading it back relies
            ' on ConvertSaveType accepting the same text that GetDescription produces.
            SAVE_TP_STR = value.GetDescription
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other SAVE_ members, this is a string and has no Implements clause.
    ''' </summary>
    Public Property SAVE_ID As String
    Public Property REANALYSIS As Decimal Implements Common.Interfaces.IOutputTarget.REANALYSIS

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
