' Defines a small cross-contaminant hierarchy. The base type carries a short description and a
' may-contain flag. One subclass adds a nullable parameter definition. The full subclass adds a
' description, translations and localizable key-value pairs that satisfy
' IConfigurationalDTOWithTranslations.
Imports RnD.Common.Interfaces
Imports RnD.Common
Imports RnD.Common.Utilities
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces

Namespace Model
#Region "DocumentRelated"
	Public Class CrossContaminantDTO
		Inherits BaseDTO
		Public Property ShortDescription As String

		Public Property MayContain As Boolean
	End Class
#End Region

#Region "CrossContaminantParameter"

	Public Class CrossContaminantParameterDTO : Inherits CrossContaminantDTO

		Public Property ParameterDefinition As Decimal?
	End Class
#End Region

	Public Class CrossContaminantFullDTO
		Inherits CrossContaminantDTO
		Implements IConfigurationalDTOWithTranslations

		Public Property Description As String
		Public Property Translations As List(Of TranslationDTO) Implements IConfigurationalDTOWithTranslations.Translations
		Public Property LocalizableProperties As List(Of CustomKeyValuePair(Of String, String)) Implements IConfigurationalDTOWithTranslations.LocalizableProperties

	End Class

End Namespace
