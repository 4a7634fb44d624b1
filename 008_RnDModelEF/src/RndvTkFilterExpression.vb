Imports RnD.Common

'''<summary>
'''Cette classe permet de créér l'entiée RndvTkFilterExpression telle qu'elle est définie dans la classe RnDConnection 
'''</summary>
'''<remarks></remarks>
'''<history>
'''	22/12/2010	Créé
'''</history>
Public Class RndvTkFilterExpression
    Inherits BaseEntity
    Implements IEntity

#Region "Membres"
    ''' <summary>
    ''' TK and VERSION together form the whole key, so each TK version holds exactly one expression.
    ''' </summary>
    <Attributes.EntityKey(1)>
    Public Property TK As Decimal

    <Attributes.EntityKey(2)>
    Public Property VERSION As Decimal

    ''' <summary>
    ''' Not part of the key; replacing EXPR updates the row rather than adding one.
    ''' </summary>
    Public Property EXPR As String
#End Region
    '''<summary>
    '''Cette fonction retourne une chaine de caractère qui défini unitvocalement une entitée RndvTkFilterExpression
    '''</summary>
    '''<remarks></remarks>
    '''<history>
    '''      22/12/2010        Créé
    '''</history>
    Public Overrides Function ToString() As String

        Return  RnDConnection.GetStringFunction(Me)


    End Function

End Class
