' Exposes a regulation DTO through IRegulation as a read-only ID, short description and
' description, each read straight from the DTO. The class also keeps an API reference, which is
' supplied at construction and can be replaced later through SetAPIInstance.
Imports RnD.Customizations.Interfaces

Namespace Model
Public Class Regulation
    Implements IRegulation

#Region "Declarations"

    Private InternalDTO As BusinessLayer.Interfaces.Belmebex.Model.RegulationDTO
    Private API As RnD.API.IAPI

#End Region 'Declarations

#Region "Constructors"

    Public Sub New(aRegulationDTO As BusinessLayer.Interfaces.Belmebex.Model.RegulationDTO, aApi As RnD.API.IAPI)
        InternalDTO = aRegulationDTO
        API = aApi
    End Sub

#End Region 'Constructors

#Region "Properties"

    Public ReadOnly Property ID As Decimal? Implements IRegulation.ID
        Get
            Return InternalDTO.ID
        End Get
    End Property


    Public ReadOnly Property ShortDescription As String Implements IRegulation.ShortDescription
        Get
            Return InternalDTO.ShortDescription
        End Get
    End Property


    Public ReadOnly Property Description As String Implements IRegulation.Description
        Get
            Return InternalDTO.Description
        End Get
    End Property

#End Region 'Properties


#Region "Methods"

    ''' <summary>
    ''' Fulfils ICustomizationObject, which IRegulation must inherit because the class names only
    ''' IRegulation. It overwrites the API passed to the constructor and leaves the DTO untouched.
    ''' </summary>
    Public Sub SetAPIInstance(aApi As RnD.API.IAPI) Implements ICustomizationObject.SetAPIInstance
        API = aApi
    End Sub

#End Region 'Methods

End Class
End Namespace
