Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces

'''<summary>
'''Cette classe permet de créér l'entiée RndvTkPref telle qu'elle est définie dans la classe RnDConnection 
'''</summary>
'''<remarks></remarks>
'''<history>
'''	28/09/2010	Créé
'''  04/09/2014 [BA-79]
'''  23/09/2014   [BA-80]
'''</history>
<Attributes.HistoryTable(GetType(RndvTkHs))>
Public Class RndvTkPref
    Inherits BaseEntity
    Implements IEntity
    Implements IAuditable
    Implements IHasAuditableEntity


#Region "Membres"
    ''' <summary>
    ''' Four-part key; PREF_NAME sits in position 3, and SEQ allows several rows for the same name.
    ''' </summary>
    <Attributes.EntityKey(1)>
    Public Property TK As Decimal
    <Attributes.EntityKey(2)>
    Public Property VERSION As Decimal
    <Attributes.EntityKey(3)>
    Public Property PREF_NAME As String
    <Attributes.EntityKey(4)>
    Public Property SEQ As Decimal
    Public Property PREF_VALUE As String

    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the L_AUDIT_PREFERENCES description, later assignments are ignored.
            ' Any earlier value can still be overwritten.
            If mWHAT <> Common.Enums.What.L_AUDIT_PREFERENCES.GetDescription() Then mWHAT = value
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    ''' <summary>
    ''' History is on by default; set it to False to keep changes to this row out of RndvTkHs.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' The entity audits itself, so the history code reads WHAT, TR_SEQ and EV_SEQ straight
            ' from this row.
            Return Me
        End Get
    End Property

#End Region
'''<summary>    
'''Cette fonction retourne une chaine de caractère qui défini unitvocalement une entitée RndvTkPref
'''</summary>
'''<remarks></remarks>
    Public Overrides Function ToString() As String

        Return RnDConnection.GetStringFunction(Me)

    End Function

End Class
