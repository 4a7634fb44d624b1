' Holds one info field value on a study's info card, with its layout (position, display title,
' length, rows and DisplayType), flags, and lifecycle and status values exposed through
' IDTOWithLifecycle. Its text form is the field's short description.
Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Namespace Model
    Public Class StudyInfoFieldDTO : Inherits HasComputedAllowModify : Implements IDTOWithLifecycle
        ''' <summary>
        ''' References are nullable decimals, so Nothing marks a value that is not set rather than
        ''' zero.
        ''' </summary>
        Public Property Study As System.Nullable(Of Global.System.Decimal)

        Public Property InfoCard As System.Nullable(Of Global.System.Decimal)

        Public Property InfoCardNode As System.Nullable(Of Global.System.Decimal)

        Public Property InfoField As System.Nullable(Of Global.System.Decimal)

        Public Property InfoFieldShortDescription As String

        Public Property InfoFieldNode As System.Nullable(Of Global.System.Decimal)

        Public Property InfoFieldDefinitionVersion As System.Nullable(Of Global.System.Decimal)

        ''' <summary>
        ''' The value is always kept as a string, whatever DisplayType says about how it is shown.
        ''' </summary>
        Public Property InfoFieldValue As String

        Public Property PositionX As System.Nullable(Of Global.System.Decimal)

        Public Property PositionY As System.Nullable(Of Global.System.Decimal)

        Public Property IsProtected As ThreeState

        Public Property IsMandatory As ThreeState

        Public Property IsHidden As ThreeState

        Public Property DisplayTitle As String

        Public Property DisplayLength As System.Nullable(Of Global.System.Decimal)

        Public Property DisplayType As DisplayType

        Public Property DisplayRows As System.Nullable(Of Global.System.Decimal)

        Public Property InfoFieldClass As String

        Public Property LogHistory As NullableBool

        Public Property Active As NullableBool
        Public Property LifecycleVersion As Decimal? Implements IDTOWithLifecycle.LifecycleVersion
        ''' <summary>
        ''' LifeCycle is not an interface member, unlike LifecycleVersion and Status, so only code
        ''' using this class directly reads it.
        ''' </summary>
        Public Property LifeCycle As Decimal?
        Public Property Status As Decimal? Implements IDTOWithLifecycle.Status
        Public Property StatusDescription As String

        ''' <summary>
        ''' Overloads hides the AllowModify inherited from HasComputedAllowModify, so which property
        ''' a caller gets depends on the reference's declared type.
        ''' </summary>
        Public Overloads Property AllowModify As AllowModify

        Public Overrides Function ToString() As System.String
            ' The description is passed as an argument, so any brace in it is kept as text.
            Return String.Format("{0}", InfoFieldShortDescription)
        End Function

    End Class
End Namespace
