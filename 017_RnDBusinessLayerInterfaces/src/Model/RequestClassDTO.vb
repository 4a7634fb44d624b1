' Holds one request class: its RequestType code, description, history flag, workspace id and
' translation data, which it exposes through the translation interface. The = and <> operators
' compare only RequestType, so two instances whose descriptions or ids differ still count as the
' same class.
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common.Utilities
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Namespace Model
Public Class RequestClassDTO
	Inherits RnD.Common.Interfaces.BaseDTO
	Implements IConfigurationalDTOWithTranslations, RnD.Common.Interfaces.IAssignableToWorkspaceDTO

	'---------------------------------------------------------------------------
	' propertites
	'---------------------------------------------------------------------------
	Public Property RequestType As String

	Public Property Description As String

	Public Property LogHistory As NullableBool

	Public Property UNIQUE_ID As Decimal Implements RnD.Common.Interfaces.IAssignableToWorkspaceDTO.UNIQUE_ID

	Public Property Translations As List(Of TranslationDTO) Implements IConfigurationalDTOWithTranslations.Translations

	Public Property LocalizableProperties As List(Of CustomKeyValuePair(Of String, String)) Implements IConfigurationalDTOWithTranslations.LocalizableProperties

	''' <summary>
	''' Two request classes are the same class when their RequestType codes are equal (two Nothing
	''' references are equal, Nothing and an instance are not).
	''' </summary>
	Public Shared Operator =(aLeft As RequestClassDTO, aRight As RequestClassDTO) As Boolean
		If aLeft Is Nothing OrElse aRight Is Nothing Then Return aLeft Is aRight
		' String.Equals compares ordinally and is case-sensitive, so "abc" and "ABC" differ. Two
		' instances whose RequestType is Nothing compare equal.
		Return String.Equals(aLeft.RequestType, aRight.RequestType)
	End Operator

	Public Shared Operator <>(aLeft As RequestClassDTO, aRight As RequestClassDTO) As Boolean
		' Negating = keeps both operators consistent, including when either side is Nothing.
		Return Not aLeft = aRight
	End Operator

End Class

End Namespace
