' Converts between DTOs and the customization objects that wrap them. GetCustomizationObject
' checks a DTO's runtime type. It wraps a full DTO directly through the reflection-based
' GetInstance overload. That overload finds the single class in this assembly that implements the
' requested interface and constructs it with the DTO and this API. A header DTO supplies only
' keys, so the object is loaded through sub-APIs such as Request, Sample and Plate, which this
' class inherits. Info cards and info fields are built directly, with their entity types picked
' from the parent object's interface. The DTO-based GetInstance works in reverse and unwraps a
' wrapper to its DTO.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.Common.Interfaces
Imports RnD.Model

Namespace API
    Public Class BusinessLayerAPI
        Inherits API
        Implements IBusinessLayerAPI

#Region " Constructors and Instance Variables "

        ''' <summary>
        ''' Only hands the factory to the base API, which supplies the Request, Sample, Worksheet
        ''' and other sub-APIs used by GetCustomizationObject.
        ''' </summary>
        Public Sub New(aBusinessObjectFactory As BusinessLayer.EF.Factory.BusinessObjectFactory)
            MyBase.New(aBusinessObjectFactory)
        End Sub

#End Region


#Region "Implements based on DTO"
        ''' <summary>
        ''' Unwraps a customization object to the DTO it holds. The object must be, or derive from,
        ''' BaseCustomisationObject(Of TDestination), otherwise CType throws InvalidCastException.
        ''' Nothing passes the cast and then fails on InternalDTO with a NullReferenceException.
        ''' </summary>
        Public Function GetInstance(Of TDestination As {IBaseDTO})(aDTO As ICustomizationObject) As TDestination Implements IBusinessLayerAPI.GetInstance
            Return (CType(aDTO, BaseCustomisationObject(Of TDestination))).InternalDTO
        End Function

        Public Function GetCustomizationObject(aDTO As IBaseDTO) As ICustomizationObject Implements IBusinessLayerAPI.GetCustomizationObject
            ' Branches are tested in order and the first match wins. A full DTO is checked only
            ' inside its header branch, so it is recognised only when it is also that header type.
            ' Full DTOs are wrapped as they are, while a bare header holds just keys and the
            ' object is fetched through the matching sub-API.
            If TypeOf aDTO Is RequestHeaderDTO Then
                If TypeOf aDTO Is RequestFullDTO Then
                    ' Resolves to the single-argument IBaseDTO overload of GetInstance, which
                    ' builds a new wrapper around this same DTO instance.
                    Return GetInstance(Of IRequest)(aDTO)
                Else
                    Dim lDTO = DirectCast(aDTO, RequestHeaderDTO)
                    Return Me.Request.GetRequest(lDTO.ID)
                End If
            ElseIf TypeOf aDTO Is SpecificationHeaderDTO Then
                If TypeOf aDTO Is SpecificationFullDTO Then
                    Return GetInstance(Of ISpecification)(aDTO)
                Else
                    Dim lDTO = DirectCast(aDTO, SpecificationHeaderDTO)
                    ' Both the header's ID and its Version are passed, unlike the single-ID
                    ' lookups for requests, scheduler events and samples.
                    Return Me.Specification.GetSpecification(lDTO.ID, lDTO.Version)
                End If
            ElseIf TypeOf aDTO Is SchedulerEventHeaderDTO Then
                If TypeOf aDTO Is SchedulerEventFullDTO Then
                    Return GetInstance(Of ISchedulerEvent)(aDTO)
                Else
                    Dim lDTO = DirectCast(aDTO, SchedulerEventHeaderDTO)
                    Return Me.SchedulerEvent.GetSchedulerEvent(lDTO.ID)
                End If
            ElseIf TypeOf aDTO Is SampleHeaderDTO Then
                If TypeOf aDTO Is SampleFullDTO Then
                    Return GetInstance(Of ISample)(aDTO)
                Else
                    Dim lDTO = DirectCast(aDTO, SampleHeaderDTO)
                    Return Me.Sample.GetSample(lDTO.ID)
                End If
            ElseIf TypeOf aDTO Is WorksheetHeaderDTO Then
                If TypeOf aDTO Is WorksheetFullDTO Then
                    Return GetInstance(Of IWorksheet)(aDTO)
                Else
                    Dim lDTO = DirectCast(aDTO, WorksheetHeaderDTO)
                    ' Worksheets are looked up by CodeMask, and plates below by ShortDescription,
                    ' rather than by ID.
                    Return Me.Worksheet.GetWorksheet(lDTO.CodeMask)
                End If
            ElseIf TypeOf aDTO Is PlateHeaderDTO Then
                If TypeOf aDTO Is PlateFullDTO Then
                    Return GetInstance(Of IPlate)(aDTO)
                Else
                    Dim lDTO = DirectCast(aDTO, PlateHeaderDTO)
                    Return Me.Plate.GetPlate(lDTO.ShortDescription, False)
                End If
            ElseIf TypeOf aDTO Is PlateTypeWellDTO Then
                ' From here on, several DTO types have no header-only path in this method and are
                ' wrapped directly whatever their contents.
                Return GetInstance(Of IPlateTypeWell)(aDTO)
            ElseIf TypeOf aDTO Is ParameterGroupHeaderDTO Then
                If TypeOf aDTO Is ParameterGroupFullDTO Then
                    Return GetInstance(Of IParameterGroup)(aDTO)
                Else
                    Dim lDTO = DirectCast(aDTO, ParameterGroupHeaderDTO)
                    ' A parameter-group header is resolved by loading its whole sample first and
                    ' then selecting the group by its ParameterGroup and ParameterGroupNode
                    ' values. The parameter and method branches below extend the same chain one
                    ' and two levels deeper, each with its own node value.
                    Return Me.Sample.GetSample(lDTO.SampleId).GetParameterGroup(lDTO.ParameterGroup, lDTO.ParameterGroupNode)
                End If
            ElseIf TypeOf aDTO Is ParameterHeaderDTO Then
                If TypeOf aDTO Is ParameterFullDTO Then
                    Return GetInstance(Of IParameter)(aDTO)
                Else
                    Dim lDTO = DirectCast(aDTO, ParameterHeaderDTO)
                    Return Me.Sample.GetSample(lDTO.SampleId).GetParameterGroup(lDTO.ParameterGroup, lDTO.ParameterGroupNode).GetParameter(lDTO.Parameter, lDTO.ParameterNode)
                End If
            ElseIf TypeOf aDTO Is MethodHeaderDTO Then
                If TypeOf aDTO Is MethodFullDTO Then
                    Return GetInstance(Of IMethod)(aDTO)
                Else
                    Dim lDTO = DirectCast(aDTO, MethodHeaderDTO)
                    Return Me.Sample.GetSample(lDTO.SampleId).GetParameterGroup(lDTO.ParameterGroup, lDTO.ParameterGroupNode).GetParameter(lDTO.Parameter, lDTO.ParameterNode).GetMethod(lDTO.ID, lDTO.MethodNode)
                End If
            ElseIf TypeOf aDTO Is MethodCellHeaderDTO Then
                Return GetInstance(Of IMethodCell)(aDTO)
            ElseIf TypeOf aDTO Is DocumentDTO Then
                Return GetInstance(Of IDocument)(aDTO)
            ElseIf TypeOf aDTO Is InfoFieldDTO Then
                Return GetInstance(Of IInfoField)(aDTO)
            ElseIf TypeOf aDTO Is InfoCardHeaderDTO Then
                Return GetInstance(Of IInfoCard)(aDTO)
            ElseIf TypeOf aDTO Is SpecSetDTO Then
                Return GetInstance(Of ISpecSet)(aDTO)
            ElseIf TypeOf aDTO Is MeasurementRangesDTO Then
                Return GetInstance(Of IMeasurementRanges)(aDTO)
            ElseIf TypeOf aDTO Is PlateDetailsDataDTO Then
                Return GetInstance(Of IPlateDetailsData)(aDTO)
            ElseIf TypeOf aDTO Is PlateWellDto Then
                Return GetInstance(Of IPlateWell)(aDTO)
            ElseIf TypeOf aDTO Is ComponentListFullDTO Then
                Return GetInstance(Of ISpecificationComponentList)(aDTO)
            Else
                ' Reached for any other DTO type and for Nothing, because every TypeOf test is
                ' False for Nothing, so callers must handle a Nothing result.
                Return Nothing
            End If
        End Function
#End Region

#Region "Implements based on Type"
        ''' <summary>
        ''' Finds the implementing class with GetImplementationType and calls its constructor with
        ''' the DTO and this API through Activator.CreateInstance. A class with no public
        ''' constructor accepting those two arguments makes the call throw MissingMethodException.
        ''' Every call repeats the assembly scan.
        ''' </summary>
        Public Function GetInstance(Of TDestination As {IStandardCustomizationObject})(aDto As IBaseDTO) As TDestination Implements IBusinessLayerAPI.GetInstance
            Return CType(Activator.CreateInstance(GetImplementationType(GetType(TDestination)), {aDto, Me}), TDestination)
        End Function

        ''' <summary>
        ''' Works like the overload above but passes the parent object as a third constructor
        ''' argument, so the implementing class needs a constructor taking DTO, API and parent.
        ''' </summary>
        Public Function GetInstance(Of TDestination As {ICustomizationObjectWithParent})(aDTO As IBaseDTO, aParentType As ICustomizationObject) As TDestination Implements IBusinessLayerAPI.GetInstance
            Return CType(Activator.CreateInstance(GetImplementationType(GetType(TDestination)), {aDTO, Me, aParentType}), TDestination)
        End Function

        ''' <summary>
        ''' The parent's interface, first match wins, decides the three EF entity types for the
        ''' card. The DTO cast runs before any test, so a DTO that is not an InfoCardFullDTO throws
        ''' InvalidCastException even when the parent is unsupported. A matched parent must also
        ''' implement IStandardCustomizationObject, and any other parent yields Nothing.
        ''' </summary>
        Public Function GetInfoCardInstance(aInfoCardFullDto As IBaseDTO, lCustomizationObject As ICustomizationObject) As Model.IInfoCard Implements IBusinessLayerAPI.GetInfoCardInstance
            Dim lInfoCardDTO As InfoCardFullDTO = DirectCast(aInfoCardFullDto, InfoCardFullDTO)
            If TypeOf lCustomizationObject Is Model.ISample Then
                Return (New Model.InfoCard(Of Model.EF.RndvScIc, Model.EF.RndvScIcAu, Model.EF.RndvScIi)(lInfoCardDTO, Me, DirectCast(lCustomizationObject, IStandardCustomizationObject)))
            ElseIf TypeOf lCustomizationObject Is Model.IRequest Then
                Return (New Model.InfoCard(Of Model.EF.RndvRqIc, Model.EF.RndvRqIcAu, Model.EF.RndvRqIi)(lInfoCardDTO, Me, DirectCast(lCustomizationObject, IStandardCustomizationObject)))
            ElseIf TypeOf lCustomizationObject Is Model.IWorksheet Then
                Return (New Model.InfoCard(Of Model.EF.RndvWsIc, Model.EF.RndvWsIcAu, Model.EF.RndvWsIi)(lInfoCardDTO, Me, DirectCast(lCustomizationObject, IStandardCustomizationObject)))
            ElseIf TypeOf lCustomizationObject Is Model.IPlate Then
                Return (New Model.InfoCard(Of Model.EF.RndvPlIc, Model.EF.RndvPlIcAu, Model.EF.RndvPlIi)(lInfoCardDTO, Me, DirectCast(lCustomizationObject, IStandardCustomizationObject)))
            ElseIf TypeOf lCustomizationObject Is Model.ISpecification Then
                Return (New Model.InfoCard(Of Model.EF.RndvSpIc, Model.EF.RndvSpIcAu, Model.EF.RndvSpIi)(lInfoCardDTO, Me, DirectCast(lCustomizationObject, IStandardCustomizationObject)))
            ElseIf TypeOf lCustomizationObject Is Model.ISchedulerEvent Then
                ' For scheduler events the second type argument is RndvAu, whereas the other
                ' parents use an audit type carrying their own prefix.
                Return (New Model.InfoCard(Of Model.EF.RndvSchEvIc, Model.EF.RndvAu, Model.EF.RndvSchEvIi)(lInfoCardDTO, Me, DirectCast(lCustomizationObject, IStandardCustomizationObject)))
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' lCustomizationObject must be the owning info card, since DirectCast throws otherwise.
        ''' The field's entity type follows the card's ParentInstance. There is no ISchedulerEvent
        ''' branch as in GetInfoCardInstance, so a card whose parent matches none of these
        ''' interfaces, such as a scheduler event, yields Nothing.
        ''' </summary>
        Public Function GetInfoFieldInstance(aInfoField As IBaseDTO, lCustomizationObject As ICustomizationObject) As Model.IInfoField Implements IBusinessLayerAPI.GetInfoFieldInstance

            Dim lInfoCard As Model.IInfoCard = DirectCast(lCustomizationObject, Model.IInfoCard)
            Dim lInfoFieldDTO As InfoFieldFullDTO = DirectCast(aInfoField, InfoFieldFullDTO)
            If TypeOf lInfoCard.ParentInstance Is Model.ISample Then
                Return (New Model.InfoField(Of Model.EF.RndvScIi)(lInfoFieldDTO, Me, lInfoCard))
            ElseIf TypeOf lInfoCard.ParentInstance Is Model.IRequest Then
                Return (New Model.InfoField(Of Model.EF.RndvRqIi)(lInfoFieldDTO, Me, lInfoCard))
            ElseIf TypeOf lInfoCard.ParentInstance Is Model.IWorksheet Then
                Return (New Model.InfoField(Of Model.EF.RndvWsIi)(lInfoFieldDTO, Me, lInfoCard))
            ElseIf TypeOf lInfoCard.ParentInstance Is Model.IPlate Then
                Return (New Model.InfoField(Of Model.EF.RndvPlIi)(lInfoFieldDTO, Me, lInfoCard))
            ElseIf TypeOf lInfoCard.ParentInstance Is Model.ISpecification Then
                Return (New Model.InfoField(Of Model.EF.RndvSpIi)(lInfoFieldDTO, Me, lInfoCard))
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Every type in the assembly containing API counts if it is assignable to aType, abstract
        ''' classes and interfaces included, so exactly one may exist. For example, asking for
        ''' IRequest with a single class Request implementing it returns Request. Adding a class
        ''' derived from Request gives two matches and throws.
        ''' </summary>
        Private Shared Function GetImplementationType(aType As Type) As Type
            Dim lTypes = GetType(API).Assembly.GetTypes().Where(Function(x) aType.IsAssignableFrom(x)).ToList()

            If Not lTypes.Any() Then
                Throw New Common.Exceptions.BusinessException(String.Format("Implementation for the type {0} was not found!", aType.Name))
            End If

            If lTypes.Count > 1 Then
                Throw New Common.Exceptions.BusinessException(String.Format("More than one implementation for the type {0} was found!", aType.Name))
            End If

            Return lTypes.Single()
        End Function
#End Region

    End Class
End Namespace
