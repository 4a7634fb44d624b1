Option Strict On
Namespace Belmebex.Model.Interfaces
''' <summary>
''' Base interface for IHasSpecification data.
''' </summary>
''' <remarks></remarks>
Public Interface IHasSpecification

    ''' <summary>
    ''' Gets or sets the specification id
    ''' </summary>
    ''' <returns></returns>
    Property SpecId() As Nullable(Of Decimal)

    ''' <summary>
    ''' Gets or sets the specification version
    ''' </summary>
    ''' <returns></returns>
    Property Version() As Nullable(Of Decimal)

    ''' <summary>
    ''' Gets or sets the specification value
    ''' </summary>
    ''' <returns></returns>
    Property SpecificationValue() As String

End Interface
End Namespace
