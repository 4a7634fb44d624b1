' Wraps formulation price and calculated-parameter DTOs as customization objects, so callers see
' them through the FWB interfaces. Every getter reads straight from the wrapped DTO. The few
' editable values are written back into that same DTO, and a property-changed notification is
' raised only when the new value differs from the current one. An optional parent object passed at
' construction links a price or parameter to its owner, and for parameters the material is derived
' from that parent. CommitChanges is empty in both classes, so edits stay in the DTO and go no
' further through these objects.
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.Common
Imports RnD.Model.EF

Namespace Model.FWB

Public Class FormulationPrice : Inherits CustomizationObject(Of FormulationPriceDTO, RndvFmMatPrice) : Implements IFormulationPrice

    ''' <summary>
    ''' Set only by the three-argument constructor; the two-argument constructor leaves it Nothing,
    ''' so ParentInstance then returns Nothing.
    ''' </summary>
    Private ReadOnly _ParentInstance As IStandardCustomizationObject

#Region " Constructor "

    Public Sub New(ByVal aParam As FormulationPriceDTO, ByVal aApi As API.IAPI)
        MyBase.New(aParam, aApi)
    End Sub

    Public Sub New(ByVal aParam As FormulationPriceDTO, ByVal aApi As API.IAPI, ByVal aParentInstance As IStandardCustomizationObject)
        MyBase.New(aParam, aApi)
        ' Kept read-only, so the link to the owning object cannot change after construction.
        _ParentInstance = aParentInstance
    End Sub
#End Region

    Public ReadOnly Property ID As Nullable(Of Decimal) Implements IFormulationPrice.ID
        Get
            Return InternalDTO.ID
        End Get
    End Property

    Public ReadOnly Property PriceType As Decimal Implements IFormulationPrice.PriceType
        Get
            Return InternalDTO.PriceType
        End Get
    End Property

    Public ReadOnly Property PriceTypeDescription As String Implements IFormulationPrice.PriceTypeDescription
        Get
            Return InternalDTO.PriceTypeDescription
        End Get
    End Property

    Public ReadOnly Property PlantLO As Decimal Implements IFormulationPrice.PlantLO
        Get
            Return InternalDTO.PlantLO
        End Get
    End Property

    Public ReadOnly Property PlantContext As String Implements IFormulationPrice.PlantContext
        Get
            Return InternalDTO.PlantContext
        End Get
    End Property

    Public ReadOnly Property ParentInstance As IStandardCustomizationObject Implements IFormulationPrice.ParentInstance
        Get
            Return _ParentInstance
        End Get
    End Property

    Public Property MinTotalForSolver As Double? Implements IFormulationPrice.MinTotalForSolver
        Get
            Return InternalDTO.MinTotalForSolver
        End Get
        Set(value As Double?)
            ' Equals compares the boxed nullables, so Nothing against Nothing counts as equal and
            ' nothing fires. For example, setting 5.0 over 5.0 does nothing, while setting Nothing
            ' over 5.0 writes the value and notifies. The write needs the DTO to be a
            ' FormulationPriceValuesDTO at run time, otherwise DirectCast throws
            ' InvalidCastException.
            If Not Equals(value, MinTotalForSolver) Then
                DirectCast(InternalDTO, FormulationPriceValuesDTO).MinTotalForSolver = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property


    Public Property MaxTotalForSolver As Double? Implements IFormulationPrice.MaxTotalForSolver
        Get
            Return InternalDTO.MaxTotalForSolver
        End Get
        Set(value As Double?)
            If Not Equals(value, MaxTotalForSolver) Then
                DirectCast(InternalDTO, FormulationPriceValuesDTO).MaxTotalForSolver = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property SolverObjective As String Implements IFormulationPrice.SolverObjective
        Get
            Return InternalDTO.SolverObjective
        End Get
        Set(value As String)
            If Not Equals(value, SolverObjective) Then
                DirectCast(InternalDTO, FormulationPriceValuesDTO).SolverObjective = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Empty override: committing a price saves nothing, so solver limits and objective set above
    ''' remain only in the DTO.
    ''' </summary>
    Friend Overrides Sub CommitChanges()
    End Sub

End Class

End Namespace


Namespace Model.FWB

Public Class FormulationCalculatedParameter : Inherits CustomizationObject(Of FormulationCalculatedParameterDTO, RndvFmCPs) : Implements IFormulationCalculatedParameter

    Private ReadOnly _ParentInstance As IStandardCustomizationObject


#Region " Constructor "

    Public Sub New(ByVal aParam As FormulationCalculatedParameterDTO, ByVal aApi As API.IAPI)
        MyBase.New(aParam, aApi)
    End Sub

    Public Sub New(ByVal aParam As FormulationCalculatedParameterDTO, ByVal aApi As API.IAPI, ByVal aParentInstance As IStandardCustomizationObject)
        MyBase.New(aParam, aApi)
        _ParentInstance = aParentInstance
    End Sub

#End Region


    Public ReadOnly Property ParentInstance As IStandardCustomizationObject Implements FWB.IFormulationCalculatedParameter.ParentInstance
        Get
            Return _ParentInstance
        End Get
    End Property

    ''' <summary>
    ''' Material is only the parent viewed as an IFormulationMaterial; TryCast yields Nothing when
    ''' no parent was given or the parent is of another type.
    ''' </summary>
    Public Overloads ReadOnly Property Material As FWB.IFormulationMaterial Implements FWB.IFormulationCalculatedParameter.Material
        Get
            Return TryCast(ParentInstance, FWB.IFormulationMaterial)
        End Get
    End Property

    ''' <summary>
    ''' Read-only here; only Quantity, ValueS and the three solver fields can be edited on this
    ''' object.
    ''' </summary>
    Public ReadOnly Property ContributedQuantity As Double? Implements FWB.IFormulationCalculatedParameter.ContributedQuantity
        Get
            Return InternalDTO.ContributedQuantity
        End Get
    End Property

    ''' <summary>
    ''' ID is the DTO's ParameterID, and Version and Sequence likewise map to ParameterVersion and
    ''' ParameterSequence rather than fields of the same name.
    ''' </summary>
    Public Overloads ReadOnly Property ID As Decimal? Implements FWB.IFormulationCalculatedParameter.ID
        Get
            Return InternalDTO.ParameterID
        End Get
    End Property

    Public Property Quantity As Double? Implements FWB.IFormulationCalculatedParameter.Quantity
        Get
            Return InternalDTO.Quantity
        End Get
        Set(value As Double?)
            ' Uses the same change check as the solver setters. The write goes through
            ' FormulationParameterHeaderDTO, so the wrapped DTO must be of that type at run time
            ' or DirectCast throws.
            If Not Equals(value, Quantity) Then
                DirectCast(InternalDTO, FormulationParameterHeaderDTO).Quantity = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property ValueS As String Implements FWB.IFormulationCalculatedParameter.ValueS
        Get
            Return InternalDTO.ValueS
        End Get
        Set(value As String)
            If Not Equals(value, ValueS) Then
                ' Unlike the other setters, ValueS is written on InternalDTO directly, with no
                ' cast.
                InternalDTO.ValueS = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property MinTotalForSolver As Double? Implements FWB.IFormulationCalculatedParameter.MinTotalForSolver
        Get
            Return InternalDTO.MinTotalForSolver
        End Get
        Set(value As Double?)
            If Not Equals(value, MinTotalForSolver) Then
                DirectCast(InternalDTO, FormulationParameterHeaderDTO).MinTotalForSolver = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property


    Public Property MaxTotalForSolver As Double? Implements FWB.IFormulationCalculatedParameter.MaxTotalForSolver
        Get
            Return InternalDTO.MaxTotalForSolver
        End Get
        Set(value As Double?)
            If Not Equals(value, MaxTotalForSolver) Then
                DirectCast(InternalDTO, FormulationParameterHeaderDTO).MaxTotalForSolver = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property SolverObjective As String Implements FWB.IFormulationCalculatedParameter.SolverObjective
        Get
            Return InternalDTO.SolverObjective
        End Get
        Set(value As String)
            If Not Equals(value, SolverObjective) Then
                DirectCast(InternalDTO, FormulationParameterHeaderDTO).SolverObjective = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Always Nothing; no rolled-up quantity is taken from the DTO.
    ''' </summary>
    Public ReadOnly Property RolledupQuantity As Double? Implements FWB.IFormulationCalculatedParameter.RolledupQuantity
        Get
            Return Nothing
        End Get
    End Property


    Public ReadOnly Property Sequence As Decimal Implements FWB.IFormulationCalculatedParameter.Sequence
        Get
            Return InternalDTO.ParameterSequence
        End Get
    End Property

    Public ReadOnly Property ShortDescription As String Implements FWB.IFormulationCalculatedParameter.ShortDescription
        Get
            Return InternalDTO.ShortDescription
        End Get
    End Property

    Public ReadOnly Property Unit As String Implements FWB.IFormulationCalculatedParameter.Unit
        Get
            Return InternalDTO.Unit
        End Get
    End Property

    Public ReadOnly Property Version As Decimal Implements FWB.IFormulationCalculatedParameter.Version
        Get
            Return InternalDTO.ParameterVersion
        End Get
    End Property

    Public ReadOnly Property CalculationFormula As String Implements FWB.IFormulationCalculatedParameter.CalculationFormula
        Get
            Return InternalDTO.CalculationFormula
        End Get
    End Property

    ''' <summary>
    ''' Empty, as in FormulationPrice: committing does not persist Quantity, ValueS or solver edits
    ''' made through this object.
    ''' </summary>
    Friend Overrides Sub CommitChanges()
    End Sub

End Class

End Namespace
