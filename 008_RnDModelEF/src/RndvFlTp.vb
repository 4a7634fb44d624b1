' Entity keyed by FL_TP that owns three child collections: extension rows, RndvDc rows and
' RndvDcTpFlTp rows.
Imports RnD.Common
Imports RnD.Model.EF.Attributes

Public Class RndvFlTp
    Inherits BaseEntity
    Implements IEntity
    Public Sub New()
        ' Each collection starts as an empty HashSet, so children can be added to a new instance
        ' without first checking for Nothing.
        RndvFlTpExt = New HashSet(Of RndvFlTpExt)()
        RndvDc = New HashSet(Of RndvDc)()
        RndvDcTpFlTp = New HashSet(Of RndvDcTpFlTp)()
    End Sub

    <EntityKey(1)>
    Public Property FL_TP As Decimal
    Public Property DESCRIPTION As String
    ''' <summary>
    ''' Nullable, so a row may carry no MAX_FILE_SIZE value.
    ''' </summary>
    Public Property MAX_FILE_SIZE As Decimal?

    Public Overridable Property RndvFlTpExt As ICollection(Of RndvFlTpExt)
    Public Overridable Property RndvDc As ICollection(Of RndvDc)

    Public Overridable Property RndvDcTpFlTp As ICollection(Of RndvDcTpFlTp)
    Public Overrides Function ToString() As String
        Return GetStringFunction(Me)
    End Function
End Class
