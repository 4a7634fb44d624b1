' Wraps an allergen DTO passed in at construction and exposes its ID, short description,
' description and translations as read-only properties that read straight from that DTO. An API
' reference is stored alongside it and can be swapped later through SetAPIInstance.
Imports RnD.Common
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model
Imports RnD.API
Namespace Model.Belmebex

    Partial Public Class Allergen
        Implements IAllergen, IHasInternalDTO(Of BusinessLayer.Interfaces.Belmebex.Model.AllergenDTO), ICustomizationObject

        ''' <summary>
        ''' The DTO is kept as given, and every property below reads from it rather than from copied
        ''' fields.
        ''' </summary>
        Public Sub New(aAllergenDTO As BusinessLayer.Interfaces.Belmebex.Model.AllergenDTO, aApi As API.IAPI)
            mInternalDTO = aAllergenDTO

            Me.API = aApi

        End Sub

        Dim mInternalDTO As BusinessLayer.Interfaces.Belmebex.Model.AllergenDTO
        Private API As Api.IAPI
        Friend ReadOnly Property InternalDTO() As BusinessLayer.Interfaces.Belmebex.Model.AllergenDTO Implements IHasInternalDTO(Of BusinessLayer.Interfaces.Belmebex.Model.AllergenDTO).InternalDTO
            Get
                Return mInternalDTO
            End Get
        End Property

        public ReadOnly Property ID As Decimal? Implements IAllergen.ID
            Get
                Return InternalDTO.ID
            End Get
        End Property

        Public ReadOnly Property ShortDescription As String Implements IAllergen.ShortDescription
            Get
                Return InternalDTO.ShortDescription
            End Get
        End Property

        Public ReadOnly Property Description As String Implements IAllergen.Description
            Get
                Return InternalDTO.Description
            End Get
        End Property

        ''' <summary>
        ''' Returns the DTO's own list, so callers that add or remove entries change the wrapped
        ''' DTO.
        ''' </summary>
        Public ReadOnly Property Translations As List(Of TranslationDTO) Implements IAllergen.Translations
            Get
                Return InternalDTO.Translations
            End Get
        End Property


        ''' <summary>
        ''' Overwrites the API reference that the constructor stored.
        ''' </summary>
        Public Sub SetAPIInstance(aApi As Api.IAPI) Implements ICustomizationObject.SetAPIInstance
            Me.API = aApi
        End Sub

    End Class

End Namespace
