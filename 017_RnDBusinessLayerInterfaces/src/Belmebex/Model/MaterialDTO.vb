' Holds one material record with its plants, attributes and translations, and derives its edit
' permissions and display style from IsActive. IsActive feeds AllowModify, which in turn feeds
' IsModifiable and EnableUnitEditing, so all of these computed values change whenever IsActive
' does. EvaluateNestedTypes turns a lazy Attributes sequence into a concrete list so later reads
' see fixed contents.
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports System.ComponentModel.DataAnnotations

Namespace Belmebex.Model
Public Class MaterialDTO : Inherits BaseDTO
    Implements IHasId, IHasAttributes, IEnumeratorEvaluator, IConfigurationalDTOWithTranslations

    ''' <summary>
    ''' Only Plants starts as an empty list; Attributes, Translations and LocalizableProperties stay
    ''' Nothing until assigned.
    ''' </summary>
    Public Sub New()
        Plants = New List(Of LocationHeaderDTO)
    End Sub

    Public Property ID As Decimal? Implements IHasId.ID
    <MaxLength(20)>
    Public Property MaterialValue As String
    <MaxLength(80)>
    Public Property Description As String
    Public Property MaterialDescription As String
    <MaxLength(80)>
    Public Property BaseUom As String
    <MaxLength(3)>
    Public Property MaterialSource As String
    Public Property BaseConvFactor As Decimal?
    <MaxLength(80)>
    Public Property BaseToUnit As String
    Public Property DateImported As DateTimeOffset?
    Public Property IsActive As NullableBool
    Public Property Plants As IEnumerable(Of LocationHeaderDTO)
    Public Property Attributes As IEnumerable(Of AttributeDTO) Implements IHasAttributes.Attributes
    Public Property Translations As List(Of TranslationDTO) Implements IConfigurationalDTOWithTranslations.Translations
    Public Property LocalizableProperties As List(Of CustomKeyValuePair(Of String, String)) Implements IConfigurationalDTOWithTranslations.LocalizableProperties

    <PreventCustomExport>
    Public Property LogHistory As NullableBool

    <MaxRangeDecimal(16, 6)>
    Public Property BaseQuantity As Decimal?

    ''' <summary>
    ''' Maps the three-state IsActive onto AllowModify: True gives Yes, False gives No, and any
    ''' other value, such as unset, gives Inherit.
    ''' </summary>
    Public ReadOnly Property AllowModify As AllowModify
        Get
            Select Case Me.IsActive
                Case NullableBool.True : Return AllowModify.Yes
                Case NullableBool.False : Return AllowModify.No
                Case Else : Return AllowModify.Inherit
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Computed from IsActive alone, and assigned values are discarded. Only an explicit True
    ''' yields the first style string, so False and unset share the second.
    ''' </summary>
    <MaxLength(255)>
    Public Property StatusStyle1 As String
        Get
            If Me.IsActive = NullableBool.True Then
                Return "COLOR=#0000AA"
            Else
                Return "COLOR=#7F7F7F"
            End If
        End Get
        Set(value As String)
        End Set
    End Property
    ''' <summary>
    ''' Only an explicit IsActive False makes this False, because Inherit counts as modifiable. For
    ''' example, an unset IsActive gives Inherit here and so True, while EnableUnitEditing stays
    ''' False.
    ''' </summary>
    Public ReadOnly Property IsModifiable As Boolean
        Get
            Select Case Me.AllowModify
                Case AllowModify.Yes : Return True
                Case AllowModify.No : Return False
                Case Else : Return True
            End Select
        End Get
    End Property
    Public ReadOnly Property EnableUnitEditing As Boolean
        Get
            ' Needs an explicit IsActive True, not Inherit, and a MaterialSource of exactly "ELRIVEL".
            ' A Nothing source gives False.
            If Me.AllowModify = AllowModify.Yes AndAlso Me.MaterialSource = "ELRIVEL" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property ObjectType As ObjectType
        Get
            Return ObjectType.Product
        End Get
    End Property

    ''' <summary>
    ''' ToList copies the current elements into a list, so a deferred query behind Attributes runs
    ''' once and later enumerations see the same items; Nothing is left untouched.
    ''' </summary>
    Public Sub EvaluateNestedTypes() Implements IEnumeratorEvaluator.EvaluateNestedTypes
        If Me.Attributes IsNot Nothing Then
            Me.Attributes = Me.Attributes.ToList()
        End If
    End Sub

    Public Property ModifyReason As String

End Class
End Namespace
