''' <summary>
''' Assembly-internal contract exposing one read-write flag, UseConfigurationalLanguageData, on
''' implementing types.
''' </summary>
Friend Interface IUseConfigurationOnTranslation
    Property UseConfigurationalLanguageData As Boolean
End Interface
