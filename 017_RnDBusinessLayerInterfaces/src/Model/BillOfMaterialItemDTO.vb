' Extends the BOM item header with a list of attributes and, in the substitution variant, a list
' of info cards, each created empty in a constructor.
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces

Namespace Model
    Public Class BillOfMaterialItemFullSubstitutionDTO
        Inherits BillOfMaterialItemFullDTO
        Implements IHasInfocardsAndAttributes
        Public Property InfoCards As IEnumerable(Of InfoCardFullDTO) Implements IHasInfocardsAndAttributes.InfoCards

        ''' <summary>
        ''' The base constructor runs first, so a new instance has both Attributes and InfoCards as
        ''' empty lists.
        ''' </summary>
        Public Sub New()
            InfoCards = New List(Of InfoCardFullDTO)
        End Sub

    End Class

    Public Class BillOfMaterialItemFullDTO
        Inherits BillOfMaterialItemHeaderDTO
        Implements IHasAttributes
        Public Property Attributes As IEnumerable(Of AttributeDTO) Implements IHasAttributes.Attributes

        Public Sub New()
            Me.Attributes = New List(Of AttributeDTO)
        End Sub

    End Class
End Namespace
