Option Strict On
Option Explicit On

Imports RnD.API
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Attributes
Imports RnD.Model.EF

Namespace Model.FWB
''' <summary>
''' Formulation Parameters are the objects stored in the calculations on the Formulation Workbench Tab in the Formulation module in Responsible Care Web Inventory.
''' </summary>
<RequiredLoggerProperty>
Public Class FormulationParameter
    Inherits CustomizationObject(Of FormulationParameterDTO, RndvFmPs)
    Implements IFormulationParameter

    ''' <summary>
    ''' Overload Constructor for <see cref="FormulationParameter"/> is populated by InternalDTO.Header.Request as Request, 
    ''' InternalDTO.Header.ParentMaterialUniqueID as ParentMaterialUniqueID, 
    ''' this also called Material ID Number get Class -> InternalDTO -> Header -> ParentMaterialUniqueID data property value
    ''' </summary>
    ''' <param name="aParam">The InternalDTO <see cref="FormulationParameterDTO"/> is compose inside of Material Class</param>
    ''' <param name="aApi">Reference API instance</param>
    Public Sub New(aParam As FormulationParameterDTO, aApi As IAPI)
        ' Standalone form: ParentInstance and Material stay Nothing.
        MyBase.New(aParam, aApi)
    End Sub

    ''' <summary>
    ''' Overload Constructor for <see cref="FormulationParameter"/> is populated by InternalDTO.Header.Request as Request, 
    ''' InternalDTO.Header.ParentMaterialUniqueID as ParentMaterialUniqueID, 
    ''' this also called Material ID Number get Class -> InternalDTO -> Header -> ParentMaterialUniqueID data property value
    ''' </summary>
    ''' <param name="aParam">The InternalDTO <see cref="FormulationParameterDTO"/> is compose inside of Material Class</param>
    ''' <param name="aApi">Reference API instance</param>
    ''' <param name="aParentInstance">Reference <see cref="IStandardCustomizationObject"/> instance where the current instance is added as an attribute</param>
    Public Sub New(aParam As FormulationParameterDTO, aApi As IAPI, aParentInstance As IStandardCustomizationObject)
        MyBase.New(aParam, aApi)
        ' ParentInstance is a read-only auto-property, so this constructor is the only place its
        ' backing field is set.
        _ParentInstance = aParentInstance
    End Sub

    ''' <summary>
    ''' Reference to the parent instance of <see cref="IStandardCustomizationObject"/>, where the current
    ''' instance is added as an attribute.
    ''' </summary>
    ''' <returns>
    ''' Click here for more information 
    ''' <see href="https://docs.microsoft.com/en-us/dotnet/visual-basic/programming-guide/language-features/classes-and-structures/encapsulation-fields-and-properties#auto-implemented-properties">Auto-Implemented Properties (Visual Basic)</see>
    ''' </returns>
    Public ReadOnly Property ParentInstance As IStandardCustomizationObject Implements IFormulationParameter.ParentInstance

    ''' <summary>
    ''' Material object get/set Class -> Material data property value
    ''' </summary>
    ''' <returns>This Material object for cast the ParentInstance as IFormulationMaterial to avoid correlation error message</returns>
    Public ReadOnly Property Material As IFormulationMaterial Implements IFormulationParameter.Material
        Get
            ' TryCast returns Nothing instead of throwing when the parent is some other
            ' IStandardCustomizationObject or when no parent was given.
            Return TryCast(Me.ParentInstance, IFormulationMaterial)
        End Get
    End Property

    ''' <summary>
    ''' Total amount of Quantity for Formulation Parameter.
    ''' Contributed by any specification Property.
    ''' </summary>
    ''' <returns>
    ''' <para>Retrieve the ContributedQuantity of FormulationParameterHeaderDTO in Nullable(Of Double)</para>
    ''' <para>The feature Nullable(Of T) solves the problem where a basic type (Int16, Int32, Int64, Integer, Boolean, and so on) may contain a null value</para>
    ''' <para>More information <c>https://docs.microsoft.com/en-us/dotnet/visual-basic/language-reference/data-types/how-to-define-a-nullable-data-type</c></para>
    ''' </returns>
    Public ReadOnly Property ContributedQuantity As Double? Implements IFormulationParameter.ContributedQuantity
        Get
            ' All accessors except Header cast InternalDTO to FormulationParameterHeaderDTO. They
            ' throw InvalidCastException for any other FormulationParameterDTO type, although
            ' construction succeeds.
            Return Me.InternalDTO.ContributedQuantity
        End Get
    End Property

    ''' <summary>
    ''' Name of Formulation Parameter.
    ''' </summary>
    ''' <returns>
    ''' <para>Retrieve the Header Name of InternalDTO in String</para>
    ''' </returns>
    Public ReadOnly Property Header As String Implements IFormulationParameter.Header
        Get
            ' Header reads the base DTO without a cast, so it works for every
            ' FormulationParameterDTO.
            Return Me.InternalDTO.Header
        End Get
    End Property
    
    ''' <summary>
    ''' Parameter ID shown when the Related parameter is a Specification Parameter.
    ''' </summary>
    ''' <returns>
    ''' <para>Retrieve the ParameterID of FormulationParameterHeaderDTO in Nullable(Of Decimal) data type get Class -> Parameter -> ID data property value</para>
    ''' </returns>
    Public ReadOnly Property ID As Decimal? Implements IFormulationParameter.ID
        Get
            Return Me.InternalDTO.ParameterID
        End Get
    End Property

    ''' <summary>
    ''' Getting/Setting the Quantity of this Formulation Parameter.
    ''' </summary>
    ''' <returns>
    ''' <para>Retrieve the Quantity of FormulationParameterHeaderDTO in Nullable(Of Double) data type get Class -> Parameter -> Quantity data property value</para>
    ''' </returns>
    Public Property Quantity As Double? Implements IFormulationParameter.Quantity
        Get
            Return Me.InternalDTO.Quantity
        End Get
        Set(value As Double?)
            ' Equality guard: Nothing to Nothing raises no notification, but Nothing to 0 does.
            ' Setting 1.5 over 1.5 is no change.
            If Not Object.Equals(value, Quantity) Then
                CType(Me.InternalDTO, FormulationParameterHeaderDTO).Quantity = value
                Me.NotifyPropertyChanged
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' The Minimum total quantity set of the parameter within the Formulation Workbench
    ''' </summary>
    ''' <returns>
    ''' <para>Retrieve the MinTotalForSolver of FormulationParameterHeaderDTO in Nullable(Of Double) data type get Class -> Parameter -> MinTotalForSolver data property value</para>
    ''' </returns>
    Public Property MinTotalForSolver As Double? Implements IFormulationParameter.MinTotalForSolver
        Get
            Return Me.InternalDTO.MinTotalForSolver
        End Get
        Set(value As Double?)
            ' Both solver limits follow the same equality rule as Quantity. Nothing means no limit
            ' value is held.
            If Not Object.Equals(value, MinTotalForSolver) Then
                CType(Me.InternalDTO, FormulationParameterHeaderDTO).MinTotalForSolver = value
                Me.NotifyPropertyChanged
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' The Maximum total quantity set of the parameter within the Formulation Workbench the Formulation Workbench
    ''' </summary>
    ''' <returns>
    ''' <para>Retrieve the MaxTotalForSolver of FormulationParameterHeaderDTO in Nullable(Of Double) data type get Class -> Parameter -> MaxTotalForSolver data property value</para>
    ''' </returns>
    Public Property MaxTotalForSolver As Double? Implements IFormulationParameter.MaxTotalForSolver
        Get
            Return Me.InternalDTO.MaxTotalForSolver
        End Get
        Set(value As Double?)
            If Not Object.Equals(value, MaxTotalForSolver) Then
                CType(Me.InternalDTO, FormulationParameterHeaderDTO).MaxTotalForSolver = value
                Me.NotifyPropertyChanged
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' Defines the objective that needs to be attained based on the Solver Results weather the Quantity total from the total requested should be:
    '''  * Calculated and displayed on the Mat page
    '''  * Not Calculated and Must equal a certain quantity
    '''  * Less than or = to a certain quantity
    '''  * Greater than or = to a certain quantity
    ''' <para>These Objectives are set within the Fomulation Workbench via the Right click menu</para>
    ''' </summary>
    ''' <returns>
    ''' <para>Retrieve the SolverObjective of FormulationParameterHeaderDTO in String</para>
    ''' </returns>
    Public Property SolverObjective As String Implements IFormulationParameter.SolverObjective
        Get
            Return Me.InternalDTO.SolverObjective
        End Get
        Set(value As String)
            ' Strings compare by exact content and case, so "A" to "a" counts as a change, while
            ' Nothing to Nothing does not.
            If Not Object.Equals(value, SolverObjective) Then
                CType(Me.InternalDTO, FormulationParameterHeaderDTO).SolverObjective = value
                Me.NotifyPropertyChanged
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' The Calculated Total for the Formulation Workbench
    ''' </summary>
    ''' <returns>
    ''' <para>Retrieve the RolledupQuantity of FormulationParameterHeaderDTO in Nullable(Of Double) data type get Class -> Parameter -> RolledupQuantity data property value</para>
    ''' </returns>
    Public ReadOnly Property RolledupQuantity As Double? Implements IFormulationParameter.RolledupQuantity
        Get
            ' Read-only here, although the material's RolledupQuantity is settable, so scripts
            ' cannot set a parameter's rolled-up total through this wrapper.
            Return Me.InternalDTO.RolledupQuantity
        End Get
    End Property
    
    ''' <summary>
    ''' Order of the Parameters from List view in Formulation Workbench Tab in the Formulation module in Responsible Care Web Inventory.
    ''' </summary>
    ''' <returns>
    ''' <para>Retrieve the ParameterSequence of FormulationParameterHeaderDTO in Decimal get Class -> Parameter -> ParameterSequence data property value</para>
    ''' </returns>
    Public ReadOnly Property Sequence As Decimal Implements IFormulationParameter.Sequence
        Get
            Return Me.InternalDTO.ParameterSequence
        End Get
    End Property
    
    ''' <summary>
    ''' Short Description of Formulation Parameters
    ''' </summary>
    ''' <returns>
    ''' <para>Retrieve the ShortDescription of FormulationParameterHeaderDTO in String</para>
    ''' </returns>
    Public ReadOnly Property ShortDescription As String Implements IFormulationParameter.ShortDescription
        Get
            Return Me.InternalDTO.ShortDescription
        End Get
    End Property
    
    ''' <summary>
    ''' Unit of the Formulation Parameter
    ''' </summary>
    ''' <returns>
    ''' <para>Retrieve the Unit of FormulationParameterHeaderDTO in String</para>
    ''' </returns>
    Public ReadOnly Property Unit As String Implements IFormulationParameter.Unit
        Get
            Return Me.InternalDTO.Unit
        End Get
    End Property
    
    ''' <summary>
    ''' Version used
    ''' </summary>
    ''' <returns>
    ''' <para>Retrieve the ParameterVersion of FormulationParameterHeaderDTO in decimal get Class -> Parameter -> ParameterVersion data property value</para>
    ''' </returns>
    Public ReadOnly Property Version As Decimal Implements IFormulationParameter.Version
        Get
            Return Me.InternalDTO.ParameterVersion
        End Get
    End Property

    ''' <summary>
    ''' Unlike BomItemAttribute, nothing is forwarded to a parent even when one is set. A change on
    ''' a parameter is never written from here.
    ''' </summary>
    Friend Overrides Sub CommitChanges()
        ' Needed if Parameter is used with API.FormulaWorkbench.GetFormulationParameter
        ' which provides a standalone Parameter not in a contect.
    End Sub

End Class
End Namespace
