' Entity class for a sheet keyed by SH that owns a collection of RndvFbSheetColumn rows.
Imports RnD.Common
Imports RnD.Common.ExtensionMethods
Imports RnD.Common.Extenstions
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Public Class RndvFbSheet
    Inherits BaseEntity
    Implements IEntity, IHasSequence

    ''' <summary>
    ''' Starts with an empty HashSet, so the collection is never Nothing on a new instance and
    ''' adding columns needs no null check.
    ''' </summary>
    Public Sub New()
        Me.RndvFbSheetColumn = New HashSet(Of RndvFbSheetColumn)
    End Sub

    <EntityKey(1)>
    Public Property SH As Decimal
    Public Property SHORT_DESC As String
    Public Property DESCRIPTION As String
    Public Property CREATED_ON As DateTimeOffset?
    ''' <summary>
    ''' Overridable lets a derived class, such as an EF proxy, override this navigation.
    ''' </summary>
    Public Overridable Property RndvFbSheetColumn As ICollection(Of RndvFbSheetColumn)

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
