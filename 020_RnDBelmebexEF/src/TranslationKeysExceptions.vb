''' <summary>
''' Keys of the BusinessExceptions resource for the errors of the specifications' nutritional
''' calculation.
''' </summary>
Public Enum TranslationKeysExceptions
    SpecificationIdVersionNotFound
    NutritionalGridNotFound
End Enum
