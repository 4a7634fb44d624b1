' Describes one key of a task: its column, display settings, default values, flags, the SQL used
' to fetch its values and the keys it depends on. Through IConfigurationalDTOWithTranslations it
' also carries translations and a list of localizable properties, so shared code can treat it like
' other translatable configuration objects.
Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities

Namespace Model

	Public Class TaskKeyDTO : Inherits BaseDTO : Implements IConfigurationalDTOWithTranslations


		''' <summary>
		''' Name/value pairs for the properties that can be localized; the list is Nothing until a
		''' caller assigns it.
		''' </summary>
		Public Property LocalizableProperties As List(Of CustomKeyValuePair(Of String, String)) Implements IConfigurationalDTOWithTranslations.LocalizableProperties

		Public Property Translations As List(Of TranslationDTO) Implements IConfigurationalDTOWithTranslations.Translations

		''' <summary>
		''' Task and Version are Nullable, so both can stay unset instead of falling back to 0.
		''' </summary>
		Public Property Task As Nullable(Of Decimal)
		Public Property Version As Nullable(Of Decimal)
		Public Property ShortDescription As String
		Public Property ColumnID As String
		Public Property ColumnType As String
		Public Property DisplayTitle As String
		Public Property DefaultValue As String
		Public Property DefaultValueString As String
		Public Property DefaultValueFunction As String
		Public Property [Operator] As String
		Public Property IsHidden As Boolean
		Public Property IsProtected As Boolean
		Public Property IsMandatory As Boolean
		Public Property UseMultilanguage As Boolean
		Public Property ValueListType As ValueListType
		Public Property ColumnValue As String
		Public Property Sequence As Decimal
		Public Property OrderNumber As Decimal
		''' <summary>
		''' These default to 0 and False, so a new key is neither paired with another key's sequence
		''' nor marked secondary unless a caller sets them.
		''' </summary>
		Public Property KeyPairedWithKeyOFSeq As Decimal = 0
		Public Property IsSecondaryKey As Boolean = False
		Public Property DisplayType As DisplayType
		Public Property ColumnSortOrder As String
		Public Property MinNumberOfChar As Nullable(Of Decimal)
		Public Property TaskKeyType As TaskKeyType
		Public Property SqlMetaData As List(Of String)
		Public Property SqlStatement As String
		Public Property DisplayLength As Nullable(Of Decimal)
		''' <summary>
		''' TaskKeyDependencies carries the IgnoreValidationAttribute marker, and it is Nothing
		''' until an array is assigned.
		''' </summary>
		<IgnoreValidationAttribute()>
		Public Property TaskKeyDependencies() As Decimal()
		Public Property TaskKeyValueSource As String

	End Class

End Namespace
