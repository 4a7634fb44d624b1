' Marks customization objects that can be exported and give a title for the export.
Imports RnD.Common.Enums

Namespace Model.BaseTypes
    Public Interface ICustomizationExportableObject
        Inherits ICustomizationObject

        Function GetExportTitle() As String

    End Interface
End Namespace
