Imports RnD.Common

'''<summary>
''' Cette classe permet de créér l'entiée RndvTkHsDetails telle qu'elle est définie dans la classe RnDConnection 
'''</summary>
'''<remarks></remarks>
Public Class RndvTkHsDetails
    Inherits BaseEntity
    Implements IEntity
    Implements Common.History.IExtendedAuditEntity
#Region "Membres"
    ''' <summary>
    ''' Unlike RndvTkDetailsSqlHsDetails, the key here is only TK and VERSION; SEQ and COL_ID play
    ''' no part.
    ''' </summary>
    <Attributes.EntityKey(1)>
    Public Property TK As Decimal
    <Attributes.EntityKey(2)>
    Public Property VERSION As Decimal
    ''' <summary>
    ''' Carries the same TR_SEQ and EV_SEQ pair as RndvTkHs, through IExtendedAuditEntity.
    ''' </summary>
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
''' Cette fonction retourne une chaine de caractère qui défini unitvocalement une entitée RndvTkHsDetails
'''</summary>
'''<remarks></remarks>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
