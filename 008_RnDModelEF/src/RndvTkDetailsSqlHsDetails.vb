Imports RnD.Common

'''<summary>
'''Cette classe permet de créér l'entiée RndvTkDetailsSqlHsDetails telle qu'elle est définie dans la classe RnDConnection 
'''</summary>
'''<remarks></remarks>
'''<history>
'''	18/11/2010	Créé
'''</history>
Public Class RndvTkDetailsSqlHsDetails
    Inherits BaseEntity
    Implements IEntity
    Implements Common.History.IExtendedAuditEntity

    #Region "Membres"
    ''' <summary>
    ''' Key position 1 of a four-part key (TK, VERSION, SEQ, COL_ID); the EntityKey numbers set the
    ''' order of the key parts.
    ''' </summary>
    <Attributes.EntityKey(1)>
    Public Property TK As Decimal

    <Attributes.EntityKey(2)>
    Public Property VERSION As Decimal

    <Attributes.EntityKey(3)>
    Public Property SEQ As Decimal

    ''' <summary>
    ''' COL_ID is part of the key, so each column gets its own row under the same TK, VERSION and
    ''' SEQ.
    ''' </summary>
    <Attributes.EntityKey(4)>
    Public Property COL_ID As String

    Public Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ
    ''' <summary>
    ''' The brackets are needed because Property is a Visual Basic keyword.
    ''' </summary>
    Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE

#End Region
'''<summary>
'''Cette fonction retourne une chaine de caractère qui défini unitvocalement une entitée RndvTkDetailsSqlHsDetails
'''</summary>
'''<remarks></remarks>
'''<history>
'''      18/11/2010        Créé
'''</history>
    Public Overrides Function ToString() As String

        ' The text comes from the shared RnDConnection helper, not from this class.
        Return RnDConnection.GetStringFunction(Me)


    End Function

End Class
