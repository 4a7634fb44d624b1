' Describes a unit of measure with its name, type and a conversion factor. It also has translation
' lists for localisation and a history-logging flag. ObjectType is pinned to Unit no matter what
' is assigned to it.
Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities

Namespace Belmebex.Model
    Public Class UnitDTO
        Inherits BaseDTO
        Implements IHasId, IConfigurationalDTOWithTranslations

        Public Property ID As Decimal? Implements IHasId.ID

        ''' <summary>
        ''' DataAnnotations validation rejects unit names longer than 80 characters.
        ''' </summary>
        <MaxLength(80)> Public Property Unit As String

        Public Property UnitType As String

        ''' <summary>
        ''' The value is a non-nullable Double, so an unset factor reads as 0.
        ''' </summary>
        Public Property ConversionFactor As Double

        Public Property ObjectType As ObjectType
            'We will always impose ObjectType.Unit.
            Get
                ' Writes are accepted and dropped, so reading back after assigning
                ' ObjectType.ICOOB still returns Unit.
                Return ObjectType.Unit
            End Get
            Set(value As ObjectType)
            End Set
        End Property

        Public Property Translations As List(Of TranslationDTO) Implements IConfigurationalDTOWithTranslations.Translations

        Public Property LocalizableProperties As List(Of CustomKeyValuePair(Of String, String)) Implements IConfigurationalDTOWithTranslations.LocalizableProperties

        Public Property LogHistory As NullableBool
    End Class
End Namespace
