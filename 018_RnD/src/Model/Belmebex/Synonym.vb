' Read-only view over a synonym DTO. Identifiers, descriptions and translations come straight from
' the DTO, while regulations are converted through WrapperConverter using the API instance held
' here.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.Common.Enums
Imports RnD.API
Imports RnD.Utilities

Namespace Model.Belmebex
Public Class Synonym
    Implements ISynonym, ICustomizationObject


    Private InternalDTO As SynonymFullDTO
    Private API As IAPI

    ''' <summary>
    ''' Neither argument is checked, so with a Nothing DTO every property read throws.
    ''' </summary>
    Public Sub New(aSynonymDTO As SynonymFullDTO, aApi As IAPI)
        InternalDTO = aSynonymDTO
        API = aApi
    End Sub

    Public ReadOnly Property ID As Decimal? Implements ISynonym.ID
        Get
            Return InternalDTO.ID
        End Get
    End Property

    Public ReadOnly Property ShortDescription As String Implements ISynonym.ShortDescription
        Get
            Return InternalDTO.ShortDescription
        End Get
    End Property

    Public ReadOnly Property Description As String Implements ISynonym.Description
        Get
            Return InternalDTO.Description
        End Get
    End Property

    Public ReadOnly Property Regulations As IReadOnlyCollection(Of IRegulation) Implements ISynonym.Regulations
        Get
            ' Converted again on every read, so the result reflects the API instance set most
            ' recently through SetAPIInstance.
            Return WrapperConverter.GetRegulations(InternalDTO.Regulations, API)
        End Get
    End Property

    Public ReadOnly Property Translations As List(Of TranslationDTO) Implements ISynonym.Translations
        Get
            ' Returns the DTO's own list, so changes to it alter the DTO.
            Return InternalDTO.Translations
        End Get
    End Property

    ''' <summary>
    ''' Replaces the API used only by later Regulations reads. Results already returned are
    ''' unaffected.
    ''' </summary>
    Public Sub SetAPIInstance(aApi As IAPI) Implements ICustomizationObject.SetAPIInstance
        Me.API = aApi
    End Sub
End Class
End Namespace
