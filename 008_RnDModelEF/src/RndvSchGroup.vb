' Maps an SCH group row, keyed by SCH_GROUP with a SHORT_DESC, together with its collection of
' related RndvSch rows.
Option Strict On 
Option Explicit On 
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common
Imports LorriVio.Logger

Public Class RndvSchGroup
    Inherits BaseEntity
    Implements IEntity
    <Attributes.EntityKey(1)>
    Public Property SCH_GROUP As Decimal
    Public Property SHORT_DESC As String

    Public Sub New()

        ' Starting with an empty HashSet means a new group's collection can be added to without a
        ' null check.
        Me.RndvSch = New HashSet(Of RndvSch)()

    End Sub

    Public Overridable Property RndvSch As ICollection(Of RndvSch)
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
