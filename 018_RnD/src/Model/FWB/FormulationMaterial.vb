Option Strict On
Option Explicit On

Imports RnD.API
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Utilities

Namespace Model.FWB
''' <summary>
''' Formulation Materials are the objects stored in the calculations on the Formulation Workbench Tab in the Formulation module in Responsible Care Web Inventory.
''' Formulation Materials are also refered to as "Formula Workbench Material" or "FWB Material" Interchangeably
''' </summary>
<RequiredLoggerProperty>
Public Class FormulationMaterial
    Inherits CustomizationObject(Of FormulationMaterialDTO, RndvFmMat)
    Implements IFormulationMaterial

    ''' <summary>
    ''' Determines if any updates should be propagated to the local Repository
    ''' </summary>
    ''' <returns>Initially set to <c>True</c></returns>
    Public Property DataLayerSyncronizationEnabled As Boolean = True Implements IFormulationMaterial.DataLayerSyncronizationEnabled

    ''' <summary>
    ''' The Description of the Material
    ''' </summary>
    ''' <returns></returns>
    Public Property Description As String Implements IFormulationMaterial.Description
        Get
            ' Every accessor casts InternalDTO to FormulationMaterialHeaderDTO. A material built
            ' from any other FormulationMaterialDTO type constructs fine but throws
            ' InvalidCastException on its first property access.
            Return Me.InternalDTO.Description
        End Get
        Set(value As String)
            ' Setting an equal value raises no change notification. Strings compare by content and
            ' case, and Nothing differs from an empty string, so going from Nothing to "" still
            ' notifies.
            If Not Object.Equals(value, Description) Then
                CType(Me.InternalDTO, FormulationMaterialHeaderDTO).Description = value
                Me.NotifyPropertyChanged
            End If
        End Set
    End Property

    ''' <summary>
    ''' "Order" column from list view in Formulation Workbench Tab in the Formulation module in Responsible Care Web Inventory.
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property Order As Decimal Implements IFormulationMaterial.Order
        Get
            Return Me.InternalDTO.Order
        End Get
    End Property

    ''' <summary>
    ''' Label for the Depth in the hierarchy from list view in Formulation Workbench Tab in the Formulation module in Responsible Care Web Inventory. 
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property HierarchicalLevel As Decimal Implements IFormulationMaterial.HierarchicalLevel
        Get
            Return Me.InternalDTO.Level
        End Get
    End Property

    ''' <summary>
    ''' DB "FM_MAT" ID Primary Key
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property ID As Decimal? Implements IFormulationMaterial.ID
        Get
            Return Me.InternalDTO.MaterialUniqueID
        End Get
    End Property

    ''' <summary>
    ''' Getting/Setting the material value of Formulation Material
    ''' </summary>
    ''' <returns></returns>
    Public Property MaterialValue As String Implements IFormulationMaterial.MaterialValue
        Get
            Return Me.InternalDTO.MaterialValue
        End Get
        Set(value As String)
            If Not Object.Equals(value, MaterialValue) Then
                CType(Me.InternalDTO, FormulationMaterialHeaderDTO).MaterialValue = value
                Me.NotifyPropertyChanged
            End If
        End Set
    End Property

    ''' <summary>
    ''' Internal catch temporary storage for <see cref="Parameters"/> of this instance.
    ''' </summary>
    Private mParameters As IReadOnlyCollection(Of IFormulationParameter)
    ''' <summary>
    ''' List of Parameters of Formulation Material
    ''' </summary>
    ''' <returns>Returned collection is materialized</returns>
    Public ReadOnly Property Parameters As IReadOnlyCollection(Of IFormulationParameter) Implements IFormulationMaterial.Parameters
        Get
            ' Built once on first read and never rebuilt, so parameters added to or removed from
            ' InternalDTO.Parameters afterwards do not appear here. Prices and
            ' CalculatedParameters follow the same rule.
            If mParameters Is Nothing Then
                mParameters = WrapperConverter.GetFormulationParameters(Me.InternalDTO.Parameters, Me, Me.API).ToList()
            End If
            Return mParameters
        End Get
    End Property

    ''' <summary>
    ''' Internal catch temporary storage for <see cref="Prices"/> of this instance.
    ''' </summary>
    Private mPrices As IReadOnlyCollection(Of IFormulationPrice)
    ''' <summary>
    ''' List of Price on Formulation Material
    ''' </summary>
    ''' <returns>Returned collection is materialized</returns>
    Public ReadOnly Property Prices As IReadOnlyCollection(Of IFormulationPrice) Implements IFormulationMaterial.Prices
        Get
            If mPrices Is Nothing Then
                mPrices = WrapperConverter.GetFormulationPrices(Me.InternalDTO.Prices, Me, Me.API).ToList()
            End If
            Return mPrices
        End Get
    End Property

    ''' <summary>
    ''' Internal catch temporary storage for <see cref="CalculatedParameters"/> of this instance.
    ''' </summary>
    Private mCalculatedParameters As IReadOnlyCollection(Of IFormulationCalculatedParameter)

    ''' <summary>
    ''' List of Calculated Parameters of Formulation Material
    ''' </summary>
    ''' <returns>Returned collection is materialized</returns>
    Public ReadOnly Property CalculatedParameters As IReadOnlyCollection(Of IFormulationCalculatedParameter) Implements IFormulationMaterial.CalculatedParameters
        Get
            If mCalculatedParameters Is Nothing Then
                mCalculatedParameters = WrapperConverter.GetFormulationCalculatedParameters(Me.InternalDTO.CalculatedParameters, Me, Me.API).ToList()
            End If
            Return mCalculatedParameters
        End Get
    End Property

    ''' <summary>
    ''' Internal catch temporary storage for <see cref="Materials"/> of this instance.
    ''' </summary>
    Private mMaterials As IReadOnlyCollection(Of IFormulationMaterial)

    ''' <summary>
    ''' List of Formulation Materials like sub-formulation material(s) get Class -> Materials data property value
    ''' </summary>
    ''' <returns>
    ''' <para>Returned collection is evaluated when the represented object is constructed</para>
    ''' <para>Which means named data property value</para>
    ''' </returns>
    Public ReadOnly Property Materials As IReadOnlyCollection(Of IFormulationMaterial) Implements IFormulationMaterial.Materials
        Get
            ' The cache is dropped when the DTO's child count differs from it. For example, 3
            ' cached wrappers against 4 children forces a rebuild. Children replaced at the same
            ' count, or a Nothing Children list, keep the old wrappers. Call RefreshChildMaterials
            ' for those cases.
            If mMaterials IsNot Nothing AndAlso InternalDTO.Children IsNot Nothing AndAlso
                mMaterials.Count <> InternalDTO.Children.Count Then mMaterials = Nothing
            If mMaterials Is Nothing Then
                mMaterials = WrapperConverter.GetFormulationMaterials(Me.InternalDTO.Children, Me, Me.API).ToList()
            End If
            Return mMaterials
        End Get
    End Property

    ''' <summary>
    ''' Reference to the parent instance of <see cref="IFormulationMaterial"/>, where the current
    ''' instance is added as a child <see cref="IFormulationMaterial"/> to the parent instance of <see cref="IFormulationMaterial"/>
    ''' </summary>
    Public Property ParentMaterial As IFormulationMaterial Implements Global.RnD.Model.FWB.IFormulationMaterial.ParentMaterial

    ''' <summary>
    ''' Reference Request instance.
    ''' </summary>
    ''' <returns>
    ''' By Default, for <see cref="FormulationMaterial"/> is returned like a parent request instance
    ''' </returns>
    Public ReadOnly Property Request As IRequest Implements IFormulationMaterial.Request

    ''' <summary>
    ''' Returns the related Request instance.
    ''' Overload Constructor for <see cref="FormulationMaterial"/> is populated by InternalDTO.Header.Request get Class -> InternalDTO -> Header -> Request data property value
    ''' </summary>
    ''' <param name="aMaterial">The InternalDTO <see cref="FormulationMaterialDTO"/> is compose inside of FormulationMaterial Class</param>
    ''' <param name="aApi">Reference API instance</param>
    ''' <param name="aRequest">Related Request instance</param>
    Public Sub New(aMaterial As FormulationMaterialDTO, aApi As IAPI, aRequest As IRequest)
        MyBase.New(aMaterial, aApi)
        ' Request is a read-only auto-property, so only a constructor can set its backing field.
        ' CommitChanges passes this value on.
        _Request = aRequest
    End Sub

    Public Sub New(aMaterial As FormulationMaterialDTO, aApi As IAPI, aParentMaterial As IFormulationMaterial)
        ' A child takes its parent's Request so that committing the child updates the same
        ' workbench as its parent. aParentMaterial must not be Nothing, because reading its
        ' Request throws before the base constructor runs.
        Me.New(aMaterial, aApi, aParentMaterial.Request)
        ' ParentMaterial stays publicly settable, so later assignments can make it differ from the
        ' material whose Request was copied.
        Me.ParentMaterial = aParentMaterial
    End Sub

    ''' <summary>
    ''' With this constructor both Request and ParentMaterial stay Nothing, and CommitChanges then
    ''' passes Nothing as the request.
    ''' </summary>
    Public Sub New(aMaterial As FormulationMaterialDTO, aApi As IAPI)
        MyBase.New(aMaterial, aApi)
    End Sub

    ''' <summary>
    ''' The Total Quantity of the material within the Formulation Workbench
    ''' </summary>
    ''' <returns></returns>
    Public Property Quantity As Double Implements IFormulationMaterial.Quantity
        Get
            Return Me.InternalDTO.Quantity
        End Get
        Set(value As Double)
            ' Doubles compare exactly after boxing. Going from 0.1 + 0.2 to 0.3 counts as a change
            ' and notifies, while NaN equals NaN and does not.
            If Not Object.Equals(value, Quantity) Then
                CType(Me.InternalDTO, FormulationMaterialHeaderDTO).Quantity = value
                Me.NotifyPropertyChanged
            End If
        End Set
    End Property
    ''' <summary>
    ''' The Minimum Quantity for the Solver within the Formulation Workbench
    ''' </summary>
    ''' <returns></returns>
    Public Property MinQuantityForSolver As Double? Implements IFormulationMaterial.MinQuantityForSolver
        Get
            Return Me.InternalDTO.MinQuantityForSolver
        End Get
        Set(value As Double?)
            ' Two Nothing values count as equal, so clearing an unset limit raises no
            ' notification. Nothing against 0 counts as a change.
            If Not Object.Equals(value, MinQuantityForSolver) Then
                CType(Me.InternalDTO, FormulationMaterialHeaderDTO).MinQuantityForSolver = value
                Me.NotifyPropertyChanged
            End If
        End Set
    End Property

    ''' <summary>
    ''' The Maximum Quantity for the Solver within the Formulation Workbench
    ''' </summary>
    ''' <returns></returns>
    Public Property MaxQuantityForSolver As Double? Implements IFormulationMaterial.MaxQuantityForSolver
        Get
            Return Me.InternalDTO.MaxQuantityForSolver
        End Get
        Set(value As Double?)
            If Not Object.Equals(value, MaxQuantityForSolver) Then
                CType(Me.InternalDTO, FormulationMaterialHeaderDTO).MaxQuantityForSolver = value
                Me.NotifyPropertyChanged
            End If
        End Set
    End Property

    ''' <summary>
    ''' The calculated quantity after the re-scale work
    ''' </summary>
    ''' <returns></returns>
    Public Property RescaledQuantity As Double Implements IFormulationMaterial.RescaledQuantity
        Get
            Return Me.InternalDTO.RescaledQuantity
        End Get
        Set(value As Double)
            If Not Object.Equals(value, RescaledQuantity) Then
                CType(Me.InternalDTO, FormulationMaterialHeaderDTO).RescaledQuantity = value
                Me.NotifyPropertyChanged
            End If
        End Set
    End Property

    ''' <summary>
    ''' The calculated quantity after the re-relative work
    ''' </summary>
    ''' <returns></returns>
    Public Property RelativeQuantity As Double Implements IFormulationMaterial.RelativeQuantity
        Get
            Return Me.InternalDTO.RelativeQuantity
        End Get
        Set(value As Double)
            If Not Object.Equals(value, RelativeQuantity) Then
                CType(Me.InternalDTO, FormulationMaterialHeaderDTO).RelativeQuantity = value
                Me.NotifyPropertyChanged
            End If
        End Set
    End Property

    ''' <summary>
    ''' The Rolled Up Quantity for the Formulation Workbench Calculation Parameter column from list view in Formulation Workbench Tab in the Formulation module in Responsible Care Web Inventory.
    ''' </summary>
    ''' <returns></returns>
    Public Property RolledupQuantity As Double Implements IFormulationMaterial.RolledupQuantity
        Get
            Return Me.InternalDTO.RolledupQuantity
        End Get
        Set(value As Double)
            If Not Object.Equals(value, RolledupQuantity) Then
                CType(Me.InternalDTO, FormulationMaterialHeaderDTO).RolledupQuantity = value
                Me.NotifyPropertyChanged
            End If
        End Set
    End Property

    ''' <summary>
    ''' Specification details like Specification ID Primary Key, shown only when the Row is a Specification Row.
    ''' </summary>
    ''' <returns></returns>
    Public Property Specification As Decimal? Implements IFormulationMaterial.Specification
        Get
            Return Me.InternalDTO.Specification
        End Get
        Set(value As Decimal?)
            If Not Object.Equals(value, Specification) Then
                ' Convert.ToDecimal turns Nothing into 0, so assigning Nothing stores 0 rather
                ' than clearing the link. Any other value is stored unchanged.
                CType(Me.InternalDTO, FormulationMaterialHeaderDTO).Specification = Convert.ToDecimal(value, System.Globalization.CultureInfo.InvariantCulture)
                Me.NotifyPropertyChanged
            End If
        End Set
    End Property

    ''' <summary>
    ''' Specification details like Specification Version Primary Key.
    ''' </summary>
    ''' <returns></returns>
    Public Property SpecificationVersion As Decimal? Implements IFormulationMaterial.SpecificationVersion
        Get
            Return Me.InternalDTO.SpecificationVersion
        End Get
        Set(value As Decimal?)
            If Not Object.Equals(value, SpecificationVersion) Then
                ' As with Specification, assigning Nothing stores 0.
                CType(Me.InternalDTO, FormulationMaterialHeaderDTO).SpecificationVersion = Convert.ToDecimal(value, System.Globalization.CultureInfo.InvariantCulture)
                Me.NotifyPropertyChanged
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unit of the Material
    ''' </summary>
    ''' <returns></returns>
    Public Property Unit As String Implements IFormulationMaterial.Unit
        Get
            Return Me.InternalDTO.Unit
        End Get
        Set(value As String)
            If Not Object.Equals(value, Unit) Then
                CType(Me.InternalDTO, FormulationMaterialHeaderDTO).Unit = value
                Me.NotifyPropertyChanged
            End If
        End Set
    End Property

    ''' <summary>
    ''' Icon showing a Material has changed, shown in second position in Formulation List View
    ''' </summary>
    ''' <returns></returns>
    Public Property ItemChanged As NullableBool Implements IFormulationMaterial.ItemChanged
        Get
            Return Me.InternalDTO.ItemChanged
        End Get
        Set(value As NullableBool)
            If Not Object.Equals(value, ItemChanged) Then
                CType(Me.InternalDTO, FormulationMaterialHeaderDTO).ItemChanged = value
                Me.NotifyPropertyChanged
            End If
        End Set
    End Property

    ''' <summary>
    ''' If Item is a Make up Material
    ''' </summary>
    ''' <returns></returns>
    Public Property IsMakeUp As NullableBool Implements IFormulationMaterial.IsMakeUp
        Get
            Return Me.InternalDTO.IsMakeUp
        End Get
        Set(value As NullableBool)
            If Not Object.Equals(value, IsMakeUp) Then
                CType(Me.InternalDTO, FormulationMaterialHeaderDTO).IsMakeUp = value
                Me.NotifyPropertyChanged
            End If
        End Set
    End Property

    ''' <summary>
    ''' Forces the next Materials read to build new wrappers from InternalDTO.Children. This is
    ''' needed when children change without the count changing. Wrappers obtained earlier are not
    ''' updated and are no longer the ones returned.
    ''' </summary>
    Friend Sub RefreshChildMaterials()
        mMaterials = Nothing
    End Sub

    Friend Overrides Sub CommitChanges()
        ' Writes the whole workbench for Request, and only when AutoPersistChanges is on.
        ' Otherwise nothing is written here and the change stays in the DTO.
        If InstanceAPI.FormulaWorkbench.AutoPersistChanges Then
            InstanceAPI.FormulaWorkbench.UpdateFormulaWorkbench(Request)
        End If
    End Sub

    Protected Overrides Sub PropagateAPI(aApi As IAPI)
        ' Only wrappers already built and cached receive the new API. Collections that have not
        ' been read yet are skipped.
        If mMaterials IsNot Nothing Then
            For Each lvMaterial In mMaterials
                lvMaterial.SetAPIInstance(aApi)
            Next
        End If
        If mParameters IsNot Nothing Then
            For Each lvParam In mParameters
                lvParam.SetAPIInstance(aApi)
            Next
        End If
        If mCalculatedParameters IsNot Nothing Then
            For Each lvCalcParam In mCalculatedParameters
                lvCalcParam.SetAPIInstance(aApi)
            Next
        End If
    End Sub

End Class
End Namespace
