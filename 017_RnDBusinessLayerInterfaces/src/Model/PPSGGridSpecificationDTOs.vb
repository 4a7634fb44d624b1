' Defines the grid data for a parameter spec set. ParameterSpecSetGridDTO holds the profile,
' layout, parent and info card/field keys. PPSGGridFullDTO adds the spec-set rows and layout
' details. Its two subclasses add either a specification key or a request key.
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces


Namespace Model

    Public Class ParameterSpecSetGridDTO
        Inherits ContextKeysDTO

        Public Sub New()
        End Sub

        Public Property ID As Decimal
        Public Property ParameterProfile As Decimal
        Public Property ParameterProfileVersion As Decimal

        ''' <summary>
        ''' Has no setter and always returns Specification, so every grid in this hierarchy,
        ''' including the request variant, reports the same layout type.
        ''' </summary>
        ReadOnly Property LayoutType As LayoutType
            Get
                Return Global.RnD.Common.Enums.LayoutType.Specification
            End Get
        End Property
        Public Property Layout As Decimal
        Public Property LayoutVersion As Decimal

        Public Property Parent As Decimal
        Public Property ParentVersion As Decimal
        Public Property ParentType As ObjectType

        Public Property InfoCard As Decimal
        ''' <summary>
        ''' The version is nullable while InfoCard itself is not, so a missing version is Nothing
        ''' rather than zero.
        ''' </summary>
        Public Property InfoCardVersion As Nullable(Of Decimal)

        <MaxRangeDecimal(9)>
        <IgnoreCompare>
        Public Property InfoCardNodeNumber As Decimal
        Public Property InfoField As Decimal
        Public Property InfoFieldVersion As Nullable(Of Decimal)

        <MaxRangeDecimal(9)>
        <IgnoreCompare>
        Public Property InfoFieldNodeNumber As Decimal
    End Class

    Public Class PPSGGridSpecificationDTO
        : Inherits PPSGGridFullDTO

        <IgnoreCompare>
        Public Property Specification As Decimal
        <IgnoreCompare>
        Public Property SpecificationVersion As Decimal

    End Class

    Public Class PPSGGridRequestDTO
        : Inherits PPSGGridFullDTO

        Public Property Request As Decimal

    End Class

    Public Class PPSGGridFullDTO
            :   Inherits ParameterSpecSetGridDTO

        ''' <summary>
        ''' SpecSet is an ICollection, so rows can be added, while LayoutDetails is only enumerable.
        ''' The constructor initializes neither, so both start as Nothing.
        ''' </summary>
        <ChildObject()>
        Public Property SpecSet As ICollection(Of ParameterPPSGFullDTO)
        <ChildObject()>
        Public Property LayoutDetails As IEnumerable(Of LayoutDetailDTO)

    End Class

End Namespace
