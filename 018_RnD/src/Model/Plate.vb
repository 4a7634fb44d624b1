' Plate presents one plate record from a PlateFullDTO to the API layer. Scalar properties read and
' write the DTO held by the CustomizationObject base. Setters write only when the new value
' differs and then call NotifyPropertyChanged. Collection properties (attributes, access rights,
' samples, info cards) are fetched by plate ID from the BusinessObjectFactory on first read, and
' the base class's copy of the DTO is updated at the same time. CommitChanges passes the whole
' plate to InstanceAPI.SavePlate, and the shared sCfSetter table copies field values from an
' RndvPl entity back into a PlateFullDTO.
Imports RnD.API
Imports System
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Linq
Imports RnD.Common
Imports RnD.Model.EF
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.Interfaces.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Utilities

Namespace Model

  Partial Public Class Plate
    Inherits CustomizationObject(Of PlateFullDTO, RndvPl)
    Implements IPlate

    ''' <summary>
    ''' Cache for the wrapped sample list; Nothing means it has not been built yet. Once set it is
    ''' returned as is on every later read, whereas Attributes and InfoCards call WrapperConverter
    ''' again on each read.
    ''' </summary>
    Private mSamples As IReadOnlyCollection(Of ISample) = Nothing

    ''' <summary>
    ''' The DTO and API go to the base class, which exposes them as InternalDTO, InitialInternalDTO,
    ''' API and InstanceAPI for every member below.
    ''' </summary>
    Public Sub New(aPlateFullDTO As PlateFullDTO, aApi As IAPI)
      MyBase.New(aPlateFullDTO, aApi)

      ' Each new plate starts with synchronization switched on; callers can turn it off later
      ' through the public auto-property.
      DataLayerSyncronizationEnabled = True
    End Sub

#Region "Properties Read from DTO"
    ''' <summary>
    ''' The read-only properties below have no setter on Plate, so their values change only when the
    ''' DTO itself is written, for example by the sCfSetter actions.
    ''' </summary>
    Public ReadOnly Property AllowModify As Common.Enums.AllowModify Implements IPlate.AllowModify
      Get
        Return InternalDTO.StatusAllowModify
      End Get
    End Property

    Public ReadOnly Property IsActive As Common.Enums.NullableBool Implements IPlate.IsActive
      Get
        Return InternalDTO.Active
      End Get
    End Property

    Public ReadOnly Property LifeCycle As Decimal? Implements IPlate.LifeCycle
      Get
        Return InternalDTO.LifeCycle
      End Get
    End Property

    Public ReadOnly Property LifeCycleVersion As Decimal? Implements IPlate.LifeCycleVersion
      Get
        Return InternalDTO.LifeCycleVersion
      End Get
    End Property

    Public ReadOnly Property Status As Decimal? Implements IPlate.Status
      Get
        Return InternalDTO.Status
      End Get
    End Property

    Public ReadOnly Property AccessRight As Common.Enums.AccessRight Implements IPlate.AccessRight
      Get
        Return InternalDTO.AccessRight
      End Get
    End Property

    Public ReadOnly Property CreatedById As Decimal? Implements IPlate.CreatedById
      Get
        Return InternalDTO.CreatedBy
      End Get
    End Property

    Public ReadOnly Property CreationDate As DateTimeOffset? Implements IPlate.CreationDate
      Get
        Return InternalDTO.CreationDate
      End Get
    End Property

#End Region

#Region "Properties Wrapper DTO"

    ''' <summary>
    ''' Object.Equals treats two Nothing values as equal, so assigning Nothing to an empty date
    ''' raises no notification, while Nothing against a set date does.
    ''' </summary>
    Public Property Date1 As DateTimeOffset? Implements IPlate.Date1
      Get
        Return InternalDTO.Date1
      End Get
      Set
        If Not Object.Equals(Value, Date1) Then
          InternalDTO.Date1 = Value
          NotifyPropertyChanged()
        End If
      End Set
    End Property

    Public Property Date2 As DateTimeOffset? Implements IPlate.Date2
      Get
        Return InternalDTO.Date2
      End Get
      Set
        If Not Object.Equals(Value, Date2) Then
          InternalDTO.Date2 = Value
          NotifyPropertyChanged()
        End If
      End Set
    End Property

    Public Property Date3 As DateTimeOffset? Implements IPlate.Date3
      Get
        Return InternalDTO.Date3
      End Get
      Set
        If Not Object.Equals(Value, Date3) Then
          InternalDTO.Date3 = Value
          NotifyPropertyChanged()
        End If
      End Set
    End Property

    Public Property Date4 As DateTimeOffset? Implements IPlate.Date4
      Get
        Return InternalDTO.Date4
      End Get
      Set
        If Not Object.Equals(Value, Date4) Then
          InternalDTO.Date4 = Value
          NotifyPropertyChanged()
        End If
      End Set
    End Property

    Public Property Date5 As DateTimeOffset? Implements IPlate.Date5
      Get
        Return InternalDTO.Date5
      End Get
      Set
        If Not Object.Equals(Value, Date5) Then
          InternalDTO.Date5 = Value
          NotifyPropertyChanged()
        End If
      End Set
    End Property

    Public Property DueDate As DateTimeOffset? Implements IPlate.DueDate
      Get
        Return InternalDTO.DueDate
      End Get
      Set
        If Not Object.Equals(Value, DueDate) Then
          InternalDTO.DueDate = Value
          NotifyPropertyChanged()
        End If
      End Set
    End Property

    ''' <summary>
    ''' Convert.ToDecimal turns a Nothing value into 0. Assigning Nothing here therefore leaves the
    ''' DTO holding 0, and the getter then returns 0 rather than Nothing. The other layout and
    ''' version setters below behave the same way.
    ''' </summary>
    Public Property WellAssignmentLayout As Decimal? Implements IPlate.WellAssignmentLayout
      Get
        Return InternalDTO.WellAssignmentLayoutId
      End Get
      Set
        If Not Value.IsEqualTo(WellAssignmentLayout) Then
          InternalDTO.WellAssignmentLayoutId = Convert.ToDecimal(Value, CultureInfo.InvariantCulture)
          NotifyPropertyChanged()
        End If
      End Set
    End Property

    Public Property WellAssignmentLayoutVersion As Decimal? Implements IPlate.WellAssignmentLayoutVersion
      Get
        Return InternalDTO.WellAssignmentLayoutVersion
      End Get
      Set
        If Not Value.IsEqualTo(WellAssignmentLayoutVersion) Then
          InternalDTO.WellAssignmentLayoutVersion = Convert.ToDecimal(Value, CultureInfo.InvariantCulture)
          NotifyPropertyChanged()
        End If
      End Set
    End Property

    Public Property WellDataEntryLayout As Decimal? Implements IPlate.WellDataEntryLayout
      Get
        Return InternalDTO.WellDataEntryLayoutId
      End Get
      Set
        If Not Value.IsEqualTo(WellDataEntryLayout) Then
          InternalDTO.WellDataEntryLayoutId = Convert.ToDecimal(Value, CultureInfo.InvariantCulture)
          NotifyPropertyChanged()
        End If
      End Set
    End Property

    Public Property WellDataEntryLayoutVersion As Decimal? Implements IPlate.WellDataEntryLayoutVersion
      Get
        Return InternalDTO.WellDataEntryLayoutVersion
      End Get
      Set
        If Not Value.IsEqualTo(WellDataEntryLayoutVersion) Then
          InternalDTO.WellDataEntryLayoutVersion = Convert.ToDecimal(Value, CultureInfo.InvariantCulture)
          NotifyPropertyChanged()
        End If
      End Set
    End Property

    Public Property WellValidationLayout As Decimal? Implements IPlate.WellValidationLayout
      Get
        Return InternalDTO.WellValidationLayoutId
      End Get
      Set
        If Not Value.IsEqualTo(WellValidationLayout) Then
          InternalDTO.WellValidationLayoutId = Convert.ToDecimal(Value, CultureInfo.InvariantCulture)
          NotifyPropertyChanged()
        End If
      End Set
    End Property

    Public Property WellValidationLayoutVersion As Decimal? Implements IPlate.WellValidationLayoutVersion
      Get
        Return InternalDTO.WellValidationLayoutVersion
      End Get
      Set
        If Not Value.IsEqualTo(WellValidationLayoutVersion) Then
          InternalDTO.WellValidationLayoutVersion = Convert.ToDecimal(Value, CultureInfo.InvariantCulture)
          NotifyPropertyChanged()
        End If
      End Set
    End Property

    ''' <summary>
    ''' Unlike the layout setters, Value is stored without conversion, so Nothing stays Nothing in
    ''' the DTO.
    ''' </summary>
    Public Property Responsible As Decimal? Implements IPlate.Responsible
      Get
        Return InternalDTO.Responsible
      End Get
      Set
        If Not Value.IsEqualTo(Responsible) Then
          InternalDTO.Responsible = Value
          NotifyPropertyChanged()
        End If
      End Set
    End Property

    ''' <summary>
    ''' String.Compare ranks Nothing below every string, including the empty one. Changing Nothing
    ''' to "" therefore counts as a change and raises a notification. The comparison is
    ''' case-sensitive and uses the current culture.
    ''' </summary>
    Public Property Description As String Implements IPlate.Description
      Get
        Return InternalDTO.Description
      End Get
      Set
        If String.Compare(Value, Description) <> 0 Then
          InternalDTO.Description = Value
          NotifyPropertyChanged()
        End If
      End Set
    End Property

    Public ReadOnly Property Complete As Common.Enums.NullableBool Implements IPlate.Complete
      Get
        Return InternalDTO.Complete
      End Get
    End Property

    Public Property ExecutionEndDate As DateTimeOffset? Implements IPlate.ExecutionEndDate
      Get
        Return InternalDTO.ExecutionEndDate
      End Get
      Set
        If Not Object.Equals(Value, ExecutionEndDate) Then
          InternalDTO.ExecutionEndDate = Value
          NotifyPropertyChanged()
        End If
      End Set
    End Property

    Public Property ExecutionStartDate As DateTimeOffset? Implements IPlate.ExecutionStartDate
      Get
        Return InternalDTO.ExecutionStartDate
      End Get
      Set
        If Not Object.Equals(Value, ExecutionStartDate) Then
          InternalDTO.ExecutionStartDate = Value
          NotifyPropertyChanged()
        End If
      End Set
    End Property

    ''' <summary>
    ''' Every lazy collection below passes this ID to the factory, so it must be set before any of
    ''' them is read.
    ''' </summary>
    Public ReadOnly Property ID As Decimal? Implements IPlate.ID
      Get
        Return InternalDTO.ID
      End Get
    End Property

    Public ReadOnly Property LifeCycleDescription As String Implements IPlate.LifeCycleDescription
      Get
        Return InternalDTO.LifeCycleDescription
      End Get
    End Property

    Public ReadOnly Property ObjectType As Common.Enums.ObjectType Implements IPlate.ObjectType
      Get
        Return InternalDTO.ObjectType
      End Get
    End Property

    Public Property Priority As Decimal? Implements IPlate.Priority
      Get
        Return InternalDTO.Priority
      End Get
      Set
        If Not Value.IsEqualTo(Priority) Then
          InternalDTO.Priority = Value
          NotifyPropertyChanged()
        End If
      End Set
    End Property

    Public ReadOnly Property ShortDescription As String Implements IPlate.ShortDescription
      Get
        Return InternalDTO.ShortDescription
      End Get
    End Property

    Public ReadOnly Property MaxRows As Decimal? Implements IPlate.MaxRows
      Get
        Return InternalDTO.MaxRows
      End Get
    End Property

    Public ReadOnly Property MaxColumns As Decimal? Implements IPlate.MaxColumns
      Get
        Return InternalDTO.MaxColumns
      End Get
    End Property

    Public ReadOnly Property StatusDescription As String Implements IPlate.StatusDescription
      Get
        Return InternalDTO.StatusDescription
      End Get
    End Property

    ''' <summary>
    ''' The plate type is read from the template fields of the DTO; sCfSetter fills those fields
    ''' from PT, PT_SHORT_DESC and PT_VERSION.
    ''' </summary>
    Public ReadOnly Property PlateType As Decimal? Implements IPlate.PlateType
      Get
        Return InternalDTO.TemplateId
      End Get
    End Property

    Public ReadOnly Property PlateTypeDescription As String Implements IPlate.PlateTypeDescription
      Get
        Return InternalDTO.TemplateShortDescription
      End Get
    End Property

    Public ReadOnly Property PlateTypeVersion As Decimal? Implements IPlate.PlateTypeVersion
      Get
        Return InternalDTO.TemplateVersion
      End Get
    End Property

    Public ReadOnly Property PlateHeaderCF As String Implements IPlate.PlateHeaderCF
      Get
        Return InternalDTO.PlateHeaderCF
      End Get
    End Property

    ''' <summary>
    ''' The fetch runs when the DTO list is Nothing and also when it is empty. A plate with no
    ''' attributes therefore queries GetHeaders again on every read. After a fetch, UpdateCopy
    ''' passes the modified DTO to the base class.
    ''' </summary>
    Public ReadOnly Property Attributes As IReadOnlyCollection(Of IAttribute) Implements IPlate.Attributes
      Get
        If InternalDTO.Attributes Is Nothing OrElse Not InternalDTO.Attributes.Any Then
          InternalDTO.Attributes = InstanceAPI.BusinessObjectFactory.PlateAttributes.GetHeaders(InternalDTO.ID).ToList
          UpdateCopy(InternalDTO)
        End If
        Return WrapperConverter.GetAttributes(Of RndvPlAu)(InternalDTO.Attributes, API, Me)
      End Get
    End Property

    ''' <summary>
    ''' Backing field for AccessRights. Only Nothing triggers a fetch, so an empty result is cached
    ''' and not fetched again, unlike Attributes.
    ''' </summary>
    Private mAccessRights As IReadOnlyCollection(Of IAccessRight)
    Public ReadOnly Property AccessRights As IReadOnlyCollection(Of IAccessRight) Implements IPlate.AccessRights
      Get
        If mAccessRights Is Nothing Then
          mAccessRights = InstanceAPI.BusinessObjectFactory.PlateAccessRights.GetHeaders(InternalDTO.ID)
          InternalDTO.AccessRights = mAccessRights
          UpdateCopy(InternalDTO)
        End If
        ' The wrapped list comes from InternalDTO.AccessRights, which holds the cached list after
        ' the first fetch.
        Return WrapperConverter.GetAccessRights(InternalDTO.AccessRights, API, Me)
      End Get
    End Property

    ''' <summary>
    ''' Two levels of caching apply. If mSamples is set, it is returned directly. Otherwise, samples
    ''' already present in the DTO (for example, supplied with the constructor DTO) are wrapped
    ''' without any fetch. Only a missing or empty DTO list causes the sample IDs to be fetched.
    ''' </summary>
    Public ReadOnly Property Samples As IReadOnlyCollection(Of ISample) Implements IPlate.Samples
      Get
        If mSamples Is Nothing Then
          If InternalDTO.Samples Is Nothing OrElse Not InternalDTO.Samples.Any Then
            ' Each sample ID is resolved through the session cache's GetOrAddSampleFullDTO. The
            ' CType cast throws InvalidCastException if the factory session does not implement
            ' IBusinessLayerSession.
            Dim lSampleDTOs = InstanceAPI.BusinessObjectFactory.Plate.GetSamples(InternalDTO.ID).ToList.Select(Function(lSampleId) CType(InstanceAPI.BusinessObjectFactory.GenericFactorySession, IBusinessLayerSession).Cache.GetOrAddSampleFullDTO(lSampleId, InstanceAPI.BusinessObjectFactory, Nothing)).ToList
            InternalDTO.Samples = lSampleDTOs
            ' InitialInternalDTO receives its own copy of the loaded list, so later edits to the
            ' live list in InternalDTO do not reach the initial snapshot.
            InitialInternalDTO.Samples = GetDeepCopy(Of List(Of SampleFullDTO))(lSampleDTOs)
          End If
          mSamples = WrapperConverter.GetSamples(InternalDTO.Samples, API)
        End If
        Return mSamples
      End Get
    End Property

    ''' <summary>
    ''' Same rule as Attributes: a missing or empty list triggers GetAll and an UpdateCopy, and the
    ''' list is wrapped again on every read.
    ''' </summary>
    Public ReadOnly Property InfoCards As IReadOnlyCollection(Of IInfoCard) Implements IPlate.InfoCards
      Get
        If InternalDTO.InfoCards Is Nothing OrElse Not InternalDTO.InfoCards.Any Then
          InternalDTO.InfoCards = InstanceAPI.BusinessObjectFactory.PlateInfoCards.GetAll(InternalDTO.ID)
          UpdateCopy(InternalDTO)
        End If
        Return WrapperConverter.GetInfoCards(Of RndvPlIc, RndvPlIcAu, RndvPlIi)(InternalDTO.InfoCards, API, Me)
      End Get
    End Property


#End Region

    ''' <summary>
    ''' Plain auto-property; this class only sets it in the constructor and exposes it through
    ''' IPlate.
    ''' </summary>
    Public Property DataLayerSyncronizationEnabled As Boolean Implements IPlate.DataLayerSyncronizationEnabled

    ''' <summary>
    ''' ShortDescription is the value that sCfSetter copies from the entity's PL_VALUE.
    ''' </summary>
    Public Function GetExportTitle() As String Implements IPlate.GetExportTitle
      Return ShortDescription
    End Function

    ''' <summary>
    ''' The base class calls this to persist changes; it hands the whole plate to
    ''' InstanceAPI.SavePlate.
    ''' </summary>
    Friend Overrides Sub CommitChanges()
      InstanceAPI.SavePlate(Me)
    End Sub

  End Class

#Region "Sync CF Fields"

  Partial Class Plate

    ''' <summary>
    ''' Shared by all Plate instances. The outer key is the DTO type; the inner key is a field
    ''' constant from ConstantsCF. Each action casts its entity to RndvPl and its DTO to
    ''' PlateFullDTO, so any other types throw InvalidCastException. Several read-only properties,
    ''' such as Status, LifeCycle and Complete, are written in this file only through these entries.
    ''' Responsible and the well layout fields have no entry here.
    ''' </summary>
    Private Shared sCfSetter As New Dictionary(Of Type, Dictionary(Of Decimal, Action(Of IEntity, RnD.Common.Interfaces.IBaseDTO))) From {
      {GetType(PlateFullDTO), New Dictionary(Of Decimal, Action(Of IEntity, RnD.Common.Interfaces.IBaseDTO)) From {
        {ConstantsCF.VIAL_HEADER.PL, Sub(aEntity, aDto) CType(aDto, PlateFullDTO).ShortDescription = CType(aEntity, RndvPl).PL_VALUE},
        {ConstantsCF.VIAL_HEADER.PT, Sub(aEntity, aDto) CType(aDto, PlateFullDTO).TemplateId = CType(aEntity, RndvPl).PT},
        {ConstantsCF.VIAL_HEADER.PT_SHORT_DESC, Sub(aEntity, aDto) CType(aDto, PlateFullDTO).TemplateShortDescription = CType(aEntity, RndvPl).PT_SHORT_DESC},
        {ConstantsCF.VIAL_HEADER.PT_VERSION, Sub(aEntity, aDto) CType(aDto, PlateFullDTO).TemplateVersion = CType(aEntity, RndvPl).PT_VERSION},
        {ConstantsCF.VIAL_HEADER.ROW_MAX, Sub(aEntity, aDto) CType(aDto, PlateFullDTO).MaxRows = CType(aEntity, RndvPl).ROW_MAX},
        {ConstantsCF.VIAL_HEADER.COL_MAX, Sub(aEntity, aDto) CType(aDto, PlateFullDTO).MaxColumns = CType(aEntity, RndvPl).COL_MAX},
        {ConstantsCF.VIAL_PHENIX.CREATED_BY, Sub(aEntity, aDto) CType(aDto, PlateFullDTO).CreatedBy = CType(aEntity, RndvPl).CREATED_BY},
        {ConstantsCF.VIAL_PHENIX.CREATION_DATE, Sub(aEntity, aDto) CType(aDto, PlateFullDTO).CreationDate = CType(aEntity, RndvPl).CREATION_DATE},
        {ConstantsCF.VIAL_PHENIX.DESCRIPTION, Sub(aEntity, aDto) CType(aDto, PlateFullDTO).Description = CType(aEntity, RndvPl).DESCRIPTION},
        {ConstantsCF.VIAL_PHENIX.EXEC_START_DATE, Sub(aEntity, aDto) CType(aDto, PlateFullDTO).ExecutionStartDate = CType(aEntity, RndvPl).EXEC_START_DATE},
        {ConstantsCF.VIAL_PHENIX.EXEC_END_DATE, Sub(aEntity, aDto) CType(aDto, PlateFullDTO).ExecutionEndDate = CType(aEntity, RndvPl).EXEC_END_DATE},
        {ConstantsCF.VIAL_PHENIX.PRIORITY, Sub(aEntity, aDto) CType(aDto, PlateFullDTO).Priority = CType(aEntity, RndvPl).PRIORITY},
        {ConstantsCF.VIAL_PHENIX.DATE1, Sub(aEntity, aDto) CType(aDto, PlateFullDTO).Date1 = CType(aEntity, RndvPl).DATE1},
        {ConstantsCF.VIAL_PHENIX.DATE2, Sub(aEntity, aDto) CType(aDto, PlateFullDTO).Date2 = CType(aEntity, RndvPl).DATE2},
        {ConstantsCF.VIAL_PHENIX.DATE3, Sub(aEntity, aDto) CType(aDto, PlateFullDTO).Date3 = CType(aEntity, RndvPl).DATE3},
        {ConstantsCF.VIAL_PHENIX.DATE4, Sub(aEntity, aDto) CType(aDto, PlateFullDTO).Date4 = CType(aEntity, RndvPl).DATE4},
        {ConstantsCF.VIAL_PHENIX.DATE5, Sub(aEntity, aDto) CType(aDto, PlateFullDTO).Date5 = CType(aEntity, RndvPl).DATE5},
        {ConstantsCF.VIAL_HEADER.STATUS_ALLOW_MODIFY, Sub(aEntity, aDto) CType(aDto, PlateFullDTO).StatusAllowModify = CType(aEntity, RndvPl).ALLOW_MODIFY},
        {ConstantsCF.VIAL_HEADER.ACTIVE, Sub(aEntity, aDto) CType(aDto, PlateFullDTO).Active = CType(aEntity, RndvPl).ACTIVE},
        {ConstantsCF.VIAL_HEADER.SS, Sub(aEntity, aDto) CType(aDto, PlateFullDTO).Status = CType(aEntity, RndvPl).SS},
        {ConstantsCF.VIAL_HEADER.LC, Sub(aEntity, aDto) CType(aDto, PlateFullDTO).LifeCycle = CType(aEntity, RndvPl).LC},
        {ConstantsCF.VIAL_HEADER.LC_VERSION, Sub(aEntity, aDto) CType(aDto, PlateFullDTO).LifeCycleVersion = CType(aEntity, RndvPl).LC_VERSION},
        {ConstantsCF.VIAL_HEADER.COMPLETE, Sub(aEntity, aDto) CType(aDto, PlateFullDTO).Complete = CType(aEntity, RndvPl).COMPLETE}
        }}}

  End Class

#End Region
End Namespace
