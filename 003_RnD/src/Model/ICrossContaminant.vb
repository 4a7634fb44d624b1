' Describes a cross contaminant with read-only descriptions and translations; MayContain is its
' only settable member, a plain Boolean.
Imports System.Collections.Generic
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Model
    Public Interface ICrossContaminant
        Inherits IStandardCustomizationObject

        ReadOnly Property ShortDescription As String

        ReadOnly Property Description As String

        Property MayContain As Boolean

        ReadOnly Property Translations As List(Of TranslationDTO)

    End Interface
End Namespace
