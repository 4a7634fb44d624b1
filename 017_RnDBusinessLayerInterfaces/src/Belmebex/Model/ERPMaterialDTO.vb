Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Attributes
Imports System.ComponentModel.DataAnnotations

Namespace Belmebex.Model
''' <summary>
''' One ERP material with its plants and translations. The MaxLength limits only take effect where
''' DataAnnotations validation is run on this object.
''' </summary>
Public Class ERPMaterialDTO

    ''' <summary>
    ''' The material number
    ''' </summary>
    <MaxLength(20)>
    Public Property ERPMaterialValue As String

    ''' <summary>
    ''' Description of the material
    ''' </summary>
    <MaxLength(80)>
    Public Property Description As String

    ''' <summary>
    ''' The unit of measure
    ''' </summary>
    <MaxLength(20)>
    Public Property BaseUom As String

    ''' <summary>
    ''' The type of material
    ''' </summary>
    <MaxLength(3)>
    Public Property MaterialSource As String

    ''' <summary>
    ''' References to location(s)
    ''' </summary>
    Public Property Plants As List(Of MaterialLocationFullDTO)

    ''' <summary>
    ''' Associated translations
    ''' </summary>
    <IgnoreValidation>
    Public Property Translations As List(Of TranslationDTO)

End Class
End Namespace
