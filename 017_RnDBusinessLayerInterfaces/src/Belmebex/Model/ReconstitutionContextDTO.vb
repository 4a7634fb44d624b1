' Holds the input and output shapes for reconstitution: a component-list context with a chosen
' option, and a validation result that pairs source and reconstitution components with their
' quantities.
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Namespace Belmebex.Model
    Public Class ReconstitutionContextDTO
        Inherits ComponentListDataContextDTO
        ''' <summary>
        ''' The brackets are needed because Option is a Visual Basic keyword.
        ''' </summary>
        Property [Option] As Global.RnD.Common.Enums.ReconstitutionOption
    End Class

    Public Class ReconstitutionValidationResultDTO
        Inherits BaseDTO
        ''' <summary>
        ''' Both nested objects are created up front, so a caller can set their quantities without
        ''' first checking for Nothing.
        ''' </summary>
        Public Sub New()
            SourceComponent = New SourceComponentDTO()
            ReconstitutionComponent = New ReconstitutionComponentDTO()
        End Sub
        Public Property Type As Global.RnD.Common.Enums.ReconstitutionType
        Public Property SourceComponent As SourceComponentDTO
        Public Property ReconstitutionComponent As ReconstitutionComponentDTO
    End Class

    Public Class SourceComponentDTO
        Inherits BaseDTO
        Public Property ShortDescription As String
        Public Property ReconstitutedQuantity As Decimal?
    End Class

    Public Class ReconstitutionComponentDTO
        Inherits BaseDTO
        Public Property ShortDescription As String
        ''' <summary>
        ''' QuantityNeeded and QuantityAvailable are nullable, so either may be unknown.
        ''' </summary>
        Public Property QuantityNeeded As Decimal?
        Public Property QuantityAvailable As Decimal?
    End Class

    Public Class ComponentListComponentsDTO
        Inherits BaseDTO
        Public Property ComponentList As List(Of ComponentFullDTO)
    End Class

End Namespace
