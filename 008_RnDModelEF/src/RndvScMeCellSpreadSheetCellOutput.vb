Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

''' <summary>
''' Output row for one method cell's spreadsheet target. Key positions 8 to 11 follow the seven used
''' by RndvScMePk, but SC through MENODE carry no key attribute here.
''' </summary>
Public Class RndvScMeCellSpreadSheetCellOutput : Inherits BaseEntity
    Implements IEventRules, IEntity, Common.Interfaces.IOutputTarget

    Private _SAVE_TP_STR As String

    Property SC As Decimal
    Property PG As Decimal
    Property PGNODE As Decimal
    Property PA As Decimal
    Property PANODE As Decimal
    Property [ME] As Decimal
    Property MENODE As Decimal

    <EntityKey(8)> Public Property SS_ID As Decimal
    <EntityKey(9)> Public Property WS_ID As Decimal
    <EntityKey(10)> Public Property ROW_ID As Decimal
    <EntityKey(11)> Public Property ID As Decimal

    Property SAVE_PG As Decimal?
    Property SAVE_PGNODE As Decimal?
    Property SAVE_PP_VERSION As Decimal?

    Property SAVE_PA As Decimal?
    Property SAVE_PANODE As Decimal?
    Property SAVE_PR_VERSION As Decimal?

    Property SAVE_ME As Decimal?
    Property SAVE_MENODE As Decimal?
    Property SAVE_MT_VERSION As Decimal?

    Property SAVE_IDNODE As Decimal?
    Property SAVE_REANALYSIS As Decimal?

    Public Property CREATE_NEW As String
    Public Property UNIT As String
    ''' <summary>
    ''' Raw stored text. Only this class and subclasses can set it, so outside callers write through
    ''' SAVE_TP.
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

    Public Property SAVE_TP As SaveType
        Get
            ' Read back by converting the stored description, so it must stay a text that
            ' ConvertSaveType accepts.
            Return Enums.EdmFunctions.ConvertSaveType(SAVE_TP_STR)
        End Get
        Set(value As SaveType)
            ' Stores the enum's description text, not its number.
            SAVE_TP_STR = value.GetDescription
        End Set
    End Property

    Public Property SAVE_ID As String
    Public Property REANALYSIS As Decimal

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
