' Read-only view over a FormattedValueDTO behind IFormattedValue. Every property returns the
' matching DTO member, so the decimal, raw, string and validity values come unchanged from
' whatever produced the DTO.
Namespace Model
Public Class FormattedValue
    Implements IFormattedValue

#Region "Declarations"

    Private InternalDTO As RnD.Common.Model.FormattedValueDTO

#End Region 'Declarations

#Region "Constructors"

    ''' <summary>
    ''' Friend, so only code in this assembly can create instances. The DTO given here is the only
    ''' source of every property.
    ''' </summary>
    Friend Sub New(aFormattedValueDTO As RnD.Common.Model.FormattedValueDTO)
        InternalDTO = aFormattedValueDTO
    End Sub

#End Region 'Constructors


#Region "Properties"

    Public ReadOnly Property DecimalValue As Decimal? Implements IFormattedValue.DecimalValue
        Get
            Return InternalDTO.DecimalValue
        End Get
    End Property

    Public ReadOnly Property IsValid As Boolean Implements IFormattedValue.IsValid
        Get
            Return InternalDTO.IsValid
        End Get
    End Property

    Public ReadOnly Property RawValue As Decimal? Implements IFormattedValue.RawValue
        Get
            Return InternalDTO.RawValue
        End Get
    End Property

    Public ReadOnly Property StringValue As String Implements IFormattedValue.StringValue
        Get
            Return InternalDTO.StringValue
        End Get
    End Property


#End Region 'Properties

End Class
End Namespace
