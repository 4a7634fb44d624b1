' Holds the header data of a user profile: a required ID and Version, an optional EffectiveFrom to
' EffectiveTill window, descriptive and document-reference text, one-character flag fields, and
' lifecycle and status values exposed through IDTOWithLifecycle. Length and range limits are
' declared as attributes on the properties themselves. AccessRight and ObjectType are fixed: their
' getters return constants and their setters drop the value.
Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.Common.Attributes
Imports RnD.Common.Enums

Namespace Model
    Public Class UserProfileHeaderDTO
        Inherits HasComputedAllowModify
        Implements IDTOWithLifecycle

        <Required>
        <MaxRangeDecimal(5)>
        Public Property ID() As Decimal

        <Required>
        <MaxRangeDecimal(12, 4)>
        Public Property Version() As Decimal

        Public Property EffectiveFrom() As Nullable(Of DateTimeOffset)
        Public Property EffectiveTill() As Nullable(Of DateTimeOffset)

        <MaxLength(80)>
        Public Property Description() As String

        <MaxLength(80)>
        Public Property DescriptionDocument() As String

        <MaxRangeDecimal(12, 4)>
        Public Property DescriptionDocumentVersion() As Nullable(Of Decimal)

        ''' <summary>
        ''' ChangePassword, DefineMenu and ConfirmChangeStatus are strings limited to one character
        ''' rather than Booleans, so Nothing, an empty string or any single character satisfies the
        ''' length limit.
        ''' </summary>
        <MaxLength(1)>
        Public Property ChangePassword() As String

        <MaxLength(1)>
        Public Property DefineMenu() As String

        <MaxLength(1)>
        Public Property ConfirmChangeStatus() As String

        <MaxLength(20)>
        Public Property Language() As String

        <MaxLength(255)>
        Public Property LastComment() As String

        <MaxLength(2)>
        Public Property UserProfileClass() As String

        Public Property LogHistory() As NullableBool

        <MaxRangeDecimal(12, 4)>
        Public Property LifecycleVersion() As Nullable(Of Decimal) Implements IDTOWithLifecycle.LifecycleVersion

        <MaxLength(255)>
        Public Property StatusStyle1() As String

        ''' <summary>
        ''' Overrides the base property so that every profile header reports FullControl; an
        ''' assignment is accepted but discarded, so the value read after any set is still
        ''' FullControl.
        ''' </summary>
        Public Overrides Property AccessRight() As AccessRight
            Get
                Return AccessRight.FullControl
            End Get
            Set(value As AccessRight)
            End Set
        End Property

        ''' <summary>
        ''' Follows the same pattern as AccessRight: it always reads ObjectType.UserProfile and
        ''' ignores writes.
        ''' </summary>
        Public Property ObjectType() As ObjectType
            Get
                Return ObjectType.UserProfile
            End Get
            Set(value As ObjectType)
            End Set
        End Property

        <MaxRangeDecimal(12, 0)>
        Public Property LifeCycle() As Nullable(Of Decimal)
        Public Property Active() As NullableBool

        <IgnoreCompare>
        <PreventCustomExport>
        Public Property Status() As Decimal? Implements IDTOWithLifecycle.Status

        <IgnoreCompare>
        <PreventCustomExport>
        Public Property StatusDescription As String

        ''' <summary>
        ''' Forwards both get and set to MyBase, so this type and the HasComputedAllowModify base
        ''' share one stored value.
        ''' </summary>
        Public Property AllowModify() As AllowModify
            Get
                Return MyBase.AllowModify
            End Get
            Set(value As AllowModify)
                MyBase.AllowModify = value
            End Set
        End Property

    End Class


End Namespace
