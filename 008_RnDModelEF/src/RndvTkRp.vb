Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces

'''<summary>
'''Cette classe permet de créér l'entiée RndvTkRp telle qu'elle est définie dans la classe RnDConnection 
'''</summary>
'''<remarks></remarks>
'''<history>
'''	28/09/2010	Créé
'''  04/09/2014 [BA-79]
'''  23/09/2014   [BA-80]
'''</history>
<Attributes.HistoryTable(GetType(RndvTkHs))>
Public Class RndvTkRp
    Inherits BaseEntity
    Implements IEntity
    Implements IAuditable
    Implements IHasAuditableEntity


#Region "Membres"
    ''' <summary>
    ''' Six-part key; RP_VERSION and RP_TP are key parts, so the same RP under another version or
    ''' type is a separate row.
    ''' </summary>
    <Attributes.EntityKey(1)>
    Public Property TK As Decimal
    <Attributes.EntityKey(2)>
    Public Property VERSION As Decimal
    <Attributes.EntityKey(3)>
    Public Property RP As Decimal
    <Attributes.EntityKey(4)>
    Public Property RP_VERSION As Decimal
    <Attributes.EntityKey(5)>
    Public Property RP_TP As String
    <Attributes.EntityKey(6)>
    Public Property SEQ As Decimal
    ''' <summary>
    ''' Not part of the key; changing it updates the existing link.
    ''' </summary>
    Public Property VISIBLE As String
    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' The same lock as in RndvTkPref: after WHAT takes the L_AUDIT_PREFERENCES
            ' description, new values are dropped, even on this link entity.
            If mWHAT <> Common.Enums.What.L_AUDIT_PREFERENCES.GetDescription() Then mWHAT = value
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    ''' <summary>
    ''' History is on by default; set it to False to keep changes to this link out of RndvTkHs.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' Returns itself, so the audit code reads the audit fields from this link row.
            Return Me
        End Get
    End Property


#End Region
'''<summary>        
'''Cette fonction retourne une chaine de caractère qui défini unitvocalement une entitée RndvTkRp
'''</summary>
'''<remarks></remarks>
    Public Overrides Function ToString() As String

        Return RnDConnection.GetStringFunction(Me)

    End Function

End Class
