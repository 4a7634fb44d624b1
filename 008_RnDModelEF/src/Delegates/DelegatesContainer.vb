' Holds three callbacks supplied at construction, so they can travel as one object: one builds a
' history record from a tracked entity entry and a reason, one receives entries for history, and
' one sets up access rights for a list of entities.
Imports System.Data.Entity.Infrastructure
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.History

Namespace Delegates
Public Class DelegatesContainer
    Private _ManageHistory As ManageHistoryDelegate
    Public ReadOnly Property ManageHistory As ManageHistoryDelegate
        Get
            Return _ManageHistory
        End Get
    End Property

    Private _DataAccessRightsInitializer As InitializeAccessRightsDelegate
    Public ReadOnly Property DataAccessRightsInitializer As InitializeAccessRightsDelegate
        Get
            Return _DataAccessRightsInitializer
        End Get
    End Property

    ''' <summary>
    ''' Unlike the other two callbacks, this one is a public ReadOnly field rather than a property,
    ''' but it too can only be set in the constructor.
    ''' </summary>
    Public ReadOnly SetAddedEntriesForHistory As SetAddedEntriesForHistoryDelegate

    ''' <summary>
    ''' Stores each argument as given, with no check for Nothing.
    ''' </summary>
    Public Sub New(
                   aManageHistory As ManageHistoryDelegate,
                   aSetAddedEntriesForHistory As SetAddedEntriesForHistoryDelegate,
                   aDataAccessRightsInitializer As InitializeAccessRightsDelegate
                  )
        _ManageHistory = aManageHistory
        _DataAccessRightsInitializer = aDataAccessRightsInitializer
        SetAddedEntriesForHistory = aSetAddedEntriesForHistory
    End Sub

    ''' <summary>
    ''' Takes one tracked entity entry and a reason text and returns a HistoryObject.
    ''' </summary>
    Public Delegate Function ManageHistoryDelegate(aEntity As DbEntityEntry, aWhyReason As String) As HistoryObject
    Public Delegate Sub InitializeAccessRightsDelegate(aEntities As List(Of IEntityWithAccessRights))
    Public Delegate Sub SetAddedEntriesForHistoryDelegate(aList As List(Of DbEntityEntry))
End Class
End Namespace
