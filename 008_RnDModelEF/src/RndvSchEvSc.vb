' Maps the pairing of an evaluation with an SC, carrying an optional SAMPLING_DATE and navigation
' properties to both the RndvSchEv row and the RndvSc row.
Option Strict On 
Option Explicit On 
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common
Imports LorriVio.Logger

Public Class RndvSchEvSc
    Inherits BaseEntity
    Implements IEntity
    Public Property EV As Decimal
    <Attributes.EntityKey(2)>
    Public Property SC As Decimal
    ''' <summary>
    ''' Nullable, so a row may have no sampling date.
    ''' </summary>
    Public Property SAMPLING_DATE As Nullable(Of Date)

    Public Overridable Property RndvSchEv As RndvSchEv
    Public Overridable Property RndvSc As RndvSc
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
