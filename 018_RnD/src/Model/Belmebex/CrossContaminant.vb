Imports RnD.Common
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model
Imports RnD.API
Namespace Model.Belmebex

    Partial Public Class CrossContaminant
        Implements ICrossContaminant, IHasInternalDTO(Of BusinessLayer.Interfaces.Model.CrossContaminantFullDTO), ICustomizationObject
        'NOTE: The interfaces are the same for the CrossContaminant entity and the CrossContaminantCrossLink entity.  
        'In the web services these CrossContaminant entities are refered to as VCrossLink or CrossContaminantCrossLink, depending on the layer
        'In this Layer (CustomisationLayer) these have been modelled as replicas of eachother but we will refer to them as CrossContaminants only because the functionality is
        'always the same.


        Public Sub New(aCrossContaminantDTO As BusinessLayer.Interfaces.Model.CrossContaminantFullDTO, aApi As API.IAPI)
            ' The DTO is kept as given. Every property reads from or writes to it, so a Nothing
            ' DTO makes each property throw a NullReferenceException.
            mInternalDTO = aCrossContaminantDTO

            Me.API = aApi

        End Sub

        ReadOnly Property ShortDescription As String Implements ICrossContaminant.ShortDescription
            Get
                Return InternalDTO.ShortDescription
            End Get
        End Property

        ReadOnly Property Description As String Implements ICrossContaminant.Description
            Get
                Return InternalDTO.Description
            End Get
        End Property

        Property MayContain As Boolean Implements ICrossContaminant.MayContain
            Get
                Return InternalDTO.MayContain
            End Get
            Set(value As Boolean)
                ' This writes straight into the DTO and records nothing as a change. Other holders
                ' of the same DTO see the new value at once.
                InternalDTO.MayContain = value
            End Set
        End Property

        ReadOnly Property Translations As List(Of TranslationDTO) Implements ICrossContaminant.Translations
            Get
                Return InternalDTO.Translations
            End Get
        End Property

        Dim mInternalDTO As BusinessLayer.Interfaces.Model.CrossContaminantFullDTO
        Private API As API.IAPI
        Friend ReadOnly Property InternalDTO() As BusinessLayer.Interfaces.Model.CrossContaminantFullDTO Implements IHasInternalDTO(Of BusinessLayer.Interfaces.Model.CrossContaminantFullDTO).InternalDTO
            Get
                Return mInternalDTO
            End Get
        End Property

        ''' <summary>
        ''' This replaces the API used by this object after construction. The DTO and its values are
        ''' left as they are.
        ''' </summary>
        Sub SetAPIInstance(aApi As API.IAPI) Implements ICustomizationObject.SetAPIInstance
            Me.API = aApi

        End Sub

    End Class


End Namespace
