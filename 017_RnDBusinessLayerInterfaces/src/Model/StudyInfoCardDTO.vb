' Holds one info card attached to a study for passing between layers: references and window size
' as nullable decimals, flags as ThreeState or NullableBool, and lifecycle and status values
' exposed through IDTOWithLifecycle. Its text form is just the card's short description.
Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Namespace Model
    Public Class StudyInfoCardDTO : Inherits HasComputedAllowModify : Implements IDTOWithLifecycle

        Public Property Study As System.Nullable(Of Global.System.Decimal)

        Public Property InfoCard As System.Nullable(Of Global.System.Decimal)

        Public Property InfoCardShortDescription As String

        Public Property InfoCardNode As System.Nullable(Of Global.System.Decimal)

        Public Property InfoProfileVersion As System.Nullable(Of Global.System.Decimal)

        Public Property Description As String

        Public Property WinsizeX As System.Nullable(Of Global.System.Decimal)

        Public Property WinsizeY As System.Nullable(Of Global.System.Decimal)

        Public Property IsProtected As ThreeState

        Public Property IsHidden As ThreeState

        Public Property ManuallyAdded As ThreeState

        Public Property NextInfoField As System.Nullable(Of Global.System.Decimal)

        Public Property LastComment As String

        Public Property InfoCardClass As String

        Public Property LogHistory As NullableBool

        Public Property Active As NullableBool
        Public Property LifecycleVersion As Decimal? Implements IDTOWithLifecycle.LifecycleVersion
        ''' <summary>
        ''' LifeCycle is separate from LifecycleVersion and is not part of IDTOWithLifecycle, so
        ''' code working through that interface never sees it.
        ''' </summary>
        Public Property LifeCycle As Decimal?
        Public Property Status As Decimal? Implements IDTOWithLifecycle.Status
        Public Property StatusDescription As String

        ''' <summary>
        ''' Overloads hides the inherited AllowModify, so a reference typed as
        ''' HasComputedAllowModify reaches the base member, not this one.
        ''' </summary>
        Public Overloads Property AllowModify As AllowModify

        Public Overrides Function ToString() As System.String
            ' The description is passed as an argument, so any brace in it is shown as
            ' text rather than read as a placeholder.
            Return String.Format("{0}", InfoCardShortDescription)
        End Function

    End Class
End Namespace
