Imports RnD.Common

Public Class RndvTkTypes
    Inherits BaseEntity
    Implements IEntity

    Public Sub New()
        ' Starts the collection empty so that new instances never hold Nothing here; a HashSet
        ' also ignores a second add of an equal item.
        Me.RndvTk = New HashSet(Of RndvTk)
    End Sub

#Region "Members"
    <Attributes.EntityKey(1)>
    Public Property TK_TP As String
    Public Property DESCRIPTION As String

    ''' <summary>
    ''' Overridable lets Entity Framework override the navigation property for lazy loading.
    ''' </summary>
    Public Overridable Property RndvTk As ICollection(Of RndvTk)

#End Region
    '''<summary>        
    '''Cette fonction retourne une chaine de caractère qui défini unitvocalement une entitée RndvTkTypes
    '''</summary>
    '''<remarks></remarks>
    '''<history>
    '''	18/03/2013	Créé
    '''</history>
    Public Overrides Function ToString() As String

        Return RnDConnection.GetStringFunction(Me)

    End Function

End Class
