' Gathers API-level helpers that all work through one BusinessObjectFactory supplied at
' construction: JSON conversion, lookup of ParameterHeaderDTO property names for the A, B and C
' validation slots, XML and JSON export, context-key handling and pass-through named locks on the
' factory's generic session. Export first picks the internal DTO type from the object's interface
' via ExtractInternalDto, then hands that DTO to the factory's ObjectExporter. The
' BusinessLayerAPI that turns deserialized DTOs back into customization objects is created on
' first use and then reused for the instance's lifetime.
Imports Newtonsoft.Json
Imports RnD.API
Imports RnD.BusinessLayer.Interfaces.ExtensionMethods
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.ExtensionMethods
Imports RnD.Model

Namespace API
Public Class Utilities
  Implements IUtilities


#Region "fields"

  ''' <summary>
  ''' Left empty until BusinessLayerApiInstance is first read.
  ''' </summary>
  Private mBusinessLayerApi As BusinessLayerAPI
  Private ReadOnly mBusinessObjectFactory As BusinessLayer.EF.Factory.BusinessObjectFactory

#End Region

#Region "constructors"

  Public Sub New(aBusinessFactorySession As BusinessLayer.EF.Factory.BusinessObjectFactory)
    mBusinessObjectFactory = aBusinessFactorySession
  End Sub

#End Region

#Region "methods"


  Public Function Deserialize(aJson As String) As ICustomizationObject Implements IUtilities.Deserialize
    ' The JSON is read as an IDTOWithLifecycle through the project's Deserialize extension, and
    ' the business layer API then builds the matching customization object from that DTO.
    Dim lDTO = aJson.Deserialize(Of BusinessLayer.Interfaces.Model.Interfaces.IDTOWithLifecycle)()
    Return BusinessLayerApiInstance.GetCustomizationObject(lDTO)
  End Function

  Public Function Deserialize(Of T)(aJson As String) As T Implements IUtilities.Deserialize
    ' Uses Newtonsoft.Json with default settings, unlike the untyped overload above, which goes
    ' through the extension method.
    Return JsonConvert.DeserializeObject(Of T)(aJson)
  End Function

  Public Function Serialize(aObject As Object) As String Implements IUtilities.Serialize
    ' Default Newtonsoft.Json settings apply.
    Return JsonConvert.SerializeObject(aObject)
  End Function

  ''' <summary>
  ''' Returns the name of the ParameterHeaderDTO property for the requested slot rather than its
  ''' value; for example "B" yields the name of ValidLimitsB. Any input other than A, B or C,
  ''' including Nothing, throws ArgumentException.
  ''' </summary>
  Public Function GetParameterLimitIdentifier(aType As String) As String Implements IUtilities.GetParameterLimitIdentifier
    Select Case aType
      Case "A"
        Return Utils.GetPropertyName(Of BusinessLayer.Interfaces.Model.ParameterHeaderDTO, ValidationType)(Function(x) x.ValidLimitsA)
      Case "B"
        Return Utils.GetPropertyName(Of BusinessLayer.Interfaces.Model.ParameterHeaderDTO, ValidationType)(Function(x) x.ValidLimitsB)
      Case "C"
        Return Utils.GetPropertyName(Of BusinessLayer.Interfaces.Model.ParameterHeaderDTO, ValidationType)(Function(x) x.ValidLimitsC)
      Case Else
        Throw New ArgumentException("Value specified is not valid. Only 'A', 'B' and 'C' are valid values!")
    End Select
  End Function

  ''' <summary>
  ''' Same pattern as GetParameterLimitIdentifier but for the ValidSpecs properties, so "C" yields
  ''' the name of ValidSpecsC.
  ''' </summary>
  Public Function GetParameterSpecIdentifier(aType As String) As String Implements IUtilities.GetParameterSpecIdentifier
    Select Case aType
      Case "A"
        Return Utils.GetPropertyName(Of BusinessLayer.Interfaces.Model.ParameterHeaderDTO, ValidationType)(Function(x) x.ValidSpecsA)
      Case "B"
        Return Utils.GetPropertyName(Of BusinessLayer.Interfaces.Model.ParameterHeaderDTO, ValidationType)(Function(x) x.ValidSpecsB)
      Case "C"
        Return Utils.GetPropertyName(Of BusinessLayer.Interfaces.Model.ParameterHeaderDTO, ValidationType)(Function(x) x.ValidSpecsC)
      Case Else
        Throw New ArgumentException("Value specified is not valid. Only 'A', 'B' and 'C' are valid values!")
    End Select
  End Function

  ''' <summary>
  ''' Same pattern for the ValidTarget properties, e.g. "A" yields the name of ValidTargetA.
  ''' </summary>
  Public Function GetParameterTargetIdentifier(aType As String) As String Implements IUtilities.GetParameterTargetIdentifier
    Select Case aType
      Case "A"
        Return Utils.GetPropertyName(Of BusinessLayer.Interfaces.Model.ParameterHeaderDTO, ValidationType)(Function(x) x.ValidTargetA)
      Case "B"
        Return Utils.GetPropertyName(Of BusinessLayer.Interfaces.Model.ParameterHeaderDTO, ValidationType)(Function(x) x.ValidTargetB)
      Case "C"
        Return Utils.GetPropertyName(Of BusinessLayer.Interfaces.Model.ParameterHeaderDTO, ValidationType)(Function(x) x.ValidTargetC)
      Case Else
        Throw New ArgumentException("Value specified is not valid. Only 'A', 'B' and 'C' are valid values!")
    End Select
  End Function

  Public Function ExportToXml(aObject As BaseTypes.ICustomizationExportableObject) As String Implements IUtilities.ExportToXml
    ' The exporter works on internal DTOs, so the API object is unwrapped first; unsupported kinds
    ' throw before anything is exported.
    Dim lInternalDto = ExtractInternalDto(aObject)
    Return mBusinessObjectFactory.ObjectExporter.ExportObjectToXml(lInternalDto)
  End Function

  Public Function ExportToJson(aObject As BaseTypes.ICustomizationExportableObject) As String Implements IUtilities.ExportToJson
    Dim lInternalDto = ExtractInternalDto(aObject)
    Return mBusinessObjectFactory.ObjectExporter.ExportObjectToJson(lInternalDto)
  End Function

  Public Function GetSampleContextDetails(aRndvSc As Model.EF.RndvSc) As List(Of IContextKeyValue) _
    Implements IUtilities.GetSampleContextDetails
    Dim lContextKeyResults As New List(Of IContextKeyValue)
    ' Each context detail returned for the sample context row is wrapped in a ContextKeyValue
    ' bound to the API of the session's customization object factory.
    Dim lResults = mBusinessObjectFactory.ContextKey.GetContextDetails(aRndvSc)
    lContextKeyResults.AddRange(From lContext In lResults Select New ContextKeyValue(lContext, mBusinessObjectFactory.GenericFactorySession.CustomizationObjectFactory.API))

    Return lContextKeyResults
  End Function

  Public Function ApplyContextKeyFilters(ByRef aSource As List(Of Model.EF.RndvStPp), aRndvSt As Model.EF.RndvSt, aFilters As List(Of IContextKeyValue)) As List(Of Model.EF.RndvStPp) Implements IUtilities.ApplyContextKeyFilters
    ' Cast is lazy and only runs when the query on the next lines enumerates it; any filter that
    ' is not a ContextKeyValue then raises an InvalidCastException.
    Dim lFilter = aFilters.ToList.Cast(Of ContextKeyValue)
    Dim lConvertedFilters As New List(Of BusinessLayer.Interfaces.Model.ContextKeyDTO)
    ' The business layer filters on ContextKeyDTO, so each wrapper is reduced to its InternalDTO.
    lConvertedFilters.AddRange((From lItem In lFilter Select lItem.InternalDTO).ToList)
    Return mBusinessObjectFactory.ContextKey.ApplyContextKeyFilters(aSource, aRndvSt, lConvertedFilters)
  End Function

  Public Sub SwitchToDefaultLanguage() Implements IUtilities.SwitchToDefaultLanguage
    ' Writes 1D under the User.LngId key through the thread execution context helper; this class
    ' keeps no language state of its own.
    Call Common.Utilities.ThreadExecutionContextHelper.TryStoreContextValue("User.LngId", 1D)
  End Sub

#End Region

#Region "properties"

  Private ReadOnly Property BusinessLayerApiInstance As IBusinessLayerAPI
    Get
      ' Created lazily on first access and kept in mBusinessLayerApi, so all later calls share one
      ' instance built over the same factory.
      If mBusinessLayerApi Is Nothing Then
        mBusinessLayerApi = New BusinessLayerAPI(mBusinessObjectFactory)
      End If
      Return mBusinessLayerApi
    End Get
  End Property

  ''' <summary>
  ''' Locking is handled entirely by the generic factory session; by default a repeated request from
  ''' the same session is allowed.
  ''' </summary>
  Public Sub AcquireNamedLock(aLockName As String, Optional aAllowCallsFromSameSession As Boolean = True) Implements IUtilities.AcquireNamedLock
    mBusinessObjectFactory.GenericFactorySession.AcquireNamedLock(aLockName, aAllowCallsFromSameSession)
  End Sub

  Public Sub ReleaseAllNamedLocks() Implements IUtilities.ReleaseAllNamedLocks
    mBusinessObjectFactory.GenericFactorySession.ReleaseAllNamedLocks()
  End Sub

  Public Sub ReleaseNamedLock(aLockName As String) Implements IUtilities.ReleaseNamedLock
    mBusinessObjectFactory.GenericFactorySession.ReleaseNamedLock(aLockName)
  End Sub

#End Region

#Region "private methods"

  ''' <summary>
  ''' Chooses the internal DTO type by testing the object's runtime type against each supported
  ''' interface in order. The first match wins, so an object implementing both IParameterGroup and
  ''' IParameter would be exported as a ParameterGroupFullDTO. Anything unmatched throws a
  ''' BusinessException.
  ''' </summary>
  Private Function ExtractInternalDto(aObject As BaseTypes.ICustomizationExportableObject) As IBaseDTO
    Dim lInternalDto As IBaseDTO
    If GetType(ISample).IsAssignableFrom(aObject.GetType) Then
      lInternalDto = aObject.GetInternalDTO(Of BusinessLayer.Interfaces.Model.SampleFullDTO)()
    ElseIf GetType(IRequest).IsAssignableFrom(aObject.GetType) Then
      lInternalDto = aObject.GetInternalDTO(Of BusinessLayer.Interfaces.Model.RequestFullDTO)()
    ElseIf GetType(IWorksheet).IsAssignableFrom(aObject.GetType) Then
      lInternalDto = aObject.GetInternalDTO(Of BusinessLayer.Interfaces.Model.WorksheetFullDTO)()
    ElseIf GetType(ISpecification).IsAssignableFrom(aObject.GetType) Then
      lInternalDto = aObject.GetInternalDTO(Of BusinessLayer.Interfaces.Belmebex.Model.SpecificationFullDTO)()
    ElseIf GetType(IInfoCard).IsAssignableFrom(aObject.GetType) Then
      lInternalDto = aObject.GetInternalDTO(Of BusinessLayer.Interfaces.Model.InfoCardFullDTO)()
    ElseIf GetType(IParameterGroup).IsAssignableFrom(aObject.GetType) Then
      lInternalDto = aObject.GetInternalDTO(Of BusinessLayer.Interfaces.Model.ParameterGroupFullDTO)()
    ElseIf GetType(IParameter).IsAssignableFrom(aObject.GetType) Then
      lInternalDto = aObject.GetInternalDTO(Of BusinessLayer.Interfaces.Model.ParameterFullDTO)()
    ElseIf GetType(IInfoField).IsAssignableFrom(aObject.GetType) Then
      lInternalDto = aObject.GetInternalDTO(Of BusinessLayer.Interfaces.Model.InfoFieldFullDTO)()
    Else
      Throw New BusinessException("The export is not supported for this ObjectType")
    End If
    Return lInternalDto
  End Function

#End Region

End Class
End Namespace
