' Stamps parameter spec set cell and row entities with an audit WHAT code and description before
' they are saved. Each of the three IHistorySetter classes maps the add, update and remove calls
' to a What value and passes it to the shared base SetWhat, which reaches the description builder
' through the BusinessObject session. The classes differ only in that mapping and in how they use
' the entity's EnableHistory flag. The row setter switches that flag off for add and update and
' back on for remove.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF

Public MustInherit Class HistorySetter
    Inherits BusinessObject

    Public Sub New(aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    ''' <summary>
    ''' Sets the entity's WHAT code and the description made from its HistoryStrings text.
    ''' </summary>
    Protected Sub SetWhat(aEntity As IPPSGEntity, aWhat As What, aAdditionalProperties As Dictionary(Of String, Object))
        ' WHAT must be stored first, because the description is built from aEntity.WHAT; swapping
        ' the two lines would build it from the previous code.
        aEntity.WHAT = aWhat.ToString()
        aEntity.SetAuditWhatDescription(aEntity.WHAT, Session, Nothing, aAdditionalProperties)
    End Sub

End Class


Partial Public Class UpdatePpsgCellHistorySetter
    Inherits HistorySetter
    Implements IHistorySetter

    Public Sub New(aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub


    ''' <summary>
    ''' For an existing row each action maps one to one onto the matching cell What value.
    ''' </summary>
    Public Sub SetAddWhatString(Of T As IPPSGEntity)(aEntity As T, Optional aAdditionalProperties As Dictionary(Of String, Object) = Nothing) Implements IHistorySetter.SetAddWhatString
        SetWhat(aEntity, What.ParameterSpecSetCellAdded, aAdditionalProperties)
    End Sub

    Public Sub SetUpdateWhatString(Of T As IPPSGEntity)(aEntity As T, Optional aAdditionalProperties As Dictionary(Of String, Object) = Nothing) Implements IHistorySetter.SetUpdateWhatString
        SetWhat(aEntity, What.ParameterSpecSetCellUpdated, aAdditionalProperties)
    End Sub

    Public Sub SetRemoveWhatString(Of T As IPPSGEntity)(aEntity As T, Optional aAdditionalProperties As Dictionary(Of String, Object) = Nothing) Implements IHistorySetter.SetRemoveWhatString
        SetWhat(aEntity, What.ParameterSpecSetCellRemoved, aAdditionalProperties)
    End Sub

End Class


Partial Public Class UpdatePpsgRowHistorySetter
    Inherits HistorySetter
    Implements IHistorySetter

    Public Sub New(aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    ''' <summary>
    ''' A row carries no value of its own: its addition and its changes are told by its cells'
    ''' entries, so only its removal gets an entry of its own.
    ''' </summary>
    Public Sub SetAddWhatString(Of T As IPPSGEntity)(aEntity As T, Optional aAdditionalProperties As Dictionary(Of String, Object) = Nothing) Implements IHistorySetter.SetAddWhatString
        ' The flag stays on the entity, so a later call for the same entity sees it switched off.
        aEntity.EnableHistory = False
    End Sub

    Public Sub SetUpdateWhatString(Of T As IPPSGEntity)(aEntity As T, Optional aAdditionalProperties As Dictionary(Of String, Object) = Nothing) Implements IHistorySetter.SetUpdateWhatString
        aEntity.EnableHistory = False
    End Sub

    Public Sub SetRemoveWhatString(Of T As IPPSGEntity)(aEntity As T, Optional aAdditionalProperties As Dictionary(Of String, Object) = Nothing) Implements IHistorySetter.SetRemoveWhatString
        ' Switched back on explicitly, because an earlier add or update call on the same entity
        ' would otherwise leave history off and the removal would not be recorded.
        aEntity.EnableHistory = True
        SetWhat(aEntity, What.ParameterSpecSetRowRemoved, aAdditionalProperties)
    End Sub

End Class


Partial Public Class NewPpsgCellHistorySetter
    Inherits HistorySetter
    Implements IHistorySetter


    Public Sub New(aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    ''' <summary>
    ''' The cells of a row added in this unit are all told as added, also when a value is set
    ''' again before saving.
    ''' </summary>
    Public Sub SetAddWhatString(Of T As IPPSGEntity)(aEntity As T, Optional aAdditionalProperties As Dictionary(Of String, Object) = Nothing) Implements IHistorySetter.SetAddWhatString
        SetWhat(aEntity, What.ParameterSpecSetCellAdded, aAdditionalProperties)
    End Sub

    Public Sub SetUpdateWhatString(Of T As IPPSGEntity)(aEntity As T, Optional aAdditionalProperties As Dictionary(Of String, Object) = Nothing) Implements IHistorySetter.SetUpdateWhatString
        ' Unlike UpdatePpsgCellHistorySetter, an update maps to ParameterSpecSetCellAdded here, so
        ' a cell edited twice before saving still yields an added entry and no updated one.
        SetWhat(aEntity, What.ParameterSpecSetCellAdded, aAdditionalProperties)
    End Sub

    Public Sub SetRemoveWhatString(Of T As IPPSGEntity)(aEntity As T, Optional aAdditionalProperties As Dictionary(Of String, Object) = Nothing) Implements IHistorySetter.SetRemoveWhatString
        ' A cell removed from a row that is new in this unit is still recorded as removed.
        SetWhat(aEntity, What.ParameterSpecSetCellRemoved, aAdditionalProperties)
    End Sub

End Class
