Imports RnD.Common.History

Namespace History
    ''' <summary>
    ''' Holds the audit entries for the entity named by EntityKey: one standard entry and a list of
    ''' extended entries.
    ''' </summary>
    Public Class HistoryObject

        ''' <summary>
        ''' ExtendedAuditEntities is not created here and stays Nothing until assigned.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' String representation of the entity key which identifies the original entity
        ''' </summary>
        ''' <remarks></remarks>
        Public Property EntityKey As String

        ''' <summary>
        ''' Standard audit data
        ''' </summary>
        ''' <remarks></remarks>
        Public Property StandardAuditEntity As IStandardAuditEntity

        ''' <summary>
        ''' Extended audit data
        ''' </summary>
        ''' <remarks></remarks>
        Public Property ExtendedAuditEntities As List(Of IExtendedAuditEntity)
    End Class
End Namespace
