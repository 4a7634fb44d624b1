Imports RnD.Common
'''<summary>
'''Cette classe permet de créer l'entité RndvTkHs telle qu'elle est définie dans la classe RnDConnection 
'''</summary>
'''<remarks></remarks>
'''<history>
'''	28/09/2010	Créé
'''</history>
Public Class RndvTkHs
    Inherits BaseEntity
    Implements IEntity
    Implements Common.History.IStandardAuditEntity

#Region "Members"
    ''' <summary>
    ''' The key is only TK and VERSION; the audit fields below do not take part in identity.
    ''' </summary>
    <Attributes.EntityKey(1)>
    Public Property TK As Decimal

    <Attributes.EntityKey(2)>
    Public Property VERSION As Decimal

    ''' <summary>
    ''' These members are filled and read through IStandardAuditEntity, which binds them by its
    ''' Implements clauses.
    ''' </summary>
    Public Property WHO As Decimal Implements Common.History.IStandardAuditEntity.WHO
    Public Property WHO_DESCRIPTION As String Implements Common.History.IStandardAuditEntity.WHO_DESCRIPTION
    Public Property WHAT As String Implements Common.History.IStandardAuditEntity.WHAT
    Public Property WHAT_DESCRIPTION As String Implements Common.History.IStandardAuditEntity.WHAT_DESCRIPTION
    ''' <summary>
    ''' DateTimeOffset keeps the offset with the time, so log dates entered from different zones
    ''' stay comparable.
    ''' </summary>
    Public Property LOGDATE As DateTimeOffset Implements Common.History.IStandardAuditEntity.LOGDATE
    Public Property WHY As String Implements Common.History.IStandardAuditEntity.WHY
    Public Property TR_SEQ As Decimal Implements Common.History.IStandardAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IStandardAuditEntity.EV_SEQ
    Public Property DETAILS As String Implements Common.History.IStandardAuditEntity.DETAILS
    ''' <summary>
    ''' Nullable, so a row may carry no language.
    ''' </summary>
    Public Property LANG_ID As Nullable(Of Decimal) Implements Common.History.IStandardAuditEntity.LANG_ID
#End Region
    '''<summary>    
    '''Cette fonction retourne une chaine de caractère qui défini unitvocalement une entitée RndvTkHs
    '''</summary>
    '''<returns></returns>
    ''' <remarks></remarks>
    '''<history>
    '''	28/09/2010	Créé
    '''</history>
    Public Overrides Function ToString() As String

        Return RnDConnection.GetStringFunction(Me)

    End Function

End Class
