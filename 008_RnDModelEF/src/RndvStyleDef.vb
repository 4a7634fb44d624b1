' Entity keyed by VISUAL_CF and PROP_NAME that holds one property value and a SEQ. Its two related
' collections start out empty on every new instance.
Imports RnD.Common
Imports RnD.Model.EF.Attributes

Public Class RndvStyleDef
    Inherits BaseEntity
    Implements IEntity

#Region " Property: VISUAL_CF "
    <EntityKey(1)>
    Public Property VISUAL_CF As String
#End Region

#Region " Property: PROP_NAME "
    <EntityKey(2)>
    Public Property PROP_NAME As String
#End Region

#Region " Property: PROP_VALUE "
    Public Property PROP_VALUE As String
#End Region

#Region " Property: SEQ "
    Public Property SEQ As Decimal
#End Region

#Region " Navigation Properties "

    ''' <summary>
    ''' Both collections start as empty HashSets, so callers can add to them without checking for
    ''' Nothing, and duplicate references are not stored twice.
    ''' </summary>
    Public Overridable Property RndvStyleDefList As ICollection(Of RndvStyleDefList) = New HashSet(Of RndvStyleDefList)

    Public Overridable Property RndvCyStyle As ICollection(Of RndvCyStyle) = New HashSet(Of RndvCyStyle)

#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
