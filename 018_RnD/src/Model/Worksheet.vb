' Wraps a worksheet record for callers of IWorksheet, exposing its header fields as properties and
' loading related collections the first time they are read. Read-only properties return the DTO
' value unchanged. Writable ones compare the new value with the current one, write it to the DTO
' viewed as WorksheetHeaderDTO, and raise a change notification only when the value differs.
' Attributes, access rights, samples and info cards are fetched through the instance API's
' business object factory, stored on the DTO and turned into wrapper objects by WrapperConverter.
' Saving goes through CommitChanges, which hands the whole wrapper to the instance API.
Imports System.Collections.Generic
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.ComputedProperties
Imports RnD.BusinessLayer.Interfaces.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Diagnostics
Imports RnD.Eventmanager
Imports RnD.Model.EF
Imports RnD.Utilities

Namespace Model
Partial Public Class Worksheet
    Inherits CustomizationObject(Of WorksheetFullDTO, RndvWs)
    Implements IWorksheet

    ''' <summary>
    ''' Holds the loaded access rights. Nothing means they have not been fetched yet, so an empty
    ''' list is still cached and is not fetched again.
    ''' </summary>
    Private mAccessRights As List(Of AccessRightDTO)
    ''' <summary>
    ''' Holds the loaded samples, with the same rule as mAccessRights: Nothing means not yet
    ''' fetched.
    ''' </summary>
    Private mSamples As List(Of SampleFullDTO)

#Region "Constructors"

    Public Sub New(ByVal aWorksheetFullDTO As WorksheetFullDTO, ByVal aApi As API.IAPI)
        ' The base class receives the DTO and the API, and every property below reads InternalDTO
        ' and InstanceAPI from it.
        MyBase.New(aWorksheetFullDTO, aApi)
        ' The auto-property would otherwise default to False, so each worksheet built here starts
        ' with synchronization switched on.
        DataLayerSyncronizationEnabled = True
    End Sub

#End Region

    Friend Overrides Sub CommitChanges()
        ' Passes this wrapper, not just its DTO, to the save call, so the save sees the current
        ' state of the DTO.
        Me.InstanceAPI.SaveWorksheet(Me)
    End Sub

#Region "Wrapper only properties"

    ''' <summary>Property is readonly</summary>
    Public ReadOnly Property AllowModify As AllowModify Implements IWorksheet.AllowModify
        Get
            ' Comes from the DTO's StatusAllowModify field, so the worksheet's status decides the
            ' value.
            Return InternalDTO.StatusAllowModify
        End Get
    End Property

    Public ReadOnly Property IsActive As NullableBool Implements IWorksheet.IsActive
        Get
            Return InternalDTO.Active
        End Get
    End Property

    Public ReadOnly Property LifeCycle As Decimal? Implements IWorksheet.LifeCycle
        Get
            Return InternalDTO.LifeCycle
        End Get
    End Property

    Public ReadOnly Property LifeCycleVersion As Decimal? Implements IWorksheet.LifeCycleVersion
        Get
            Return InternalDTO.LifeCycleVersion
        End Get
    End Property

    Public ReadOnly Property Status As Decimal? Implements IWorksheet.Status
        Get
            Return InternalDTO.Status
        End Get
    End Property

    ''' <summary>Property is readonly</summary>
    Public ReadOnly Property AccessRight As Common.Enums.AccessRight Implements IWorksheet.AccessRight
        Get
            Return InternalDTO.AccessRight
        End Get
    End Property

    Public ReadOnly Property CreatedById As Decimal? Implements IWorksheet.CreatedById
        Get
            Return InternalDTO.CreatedBy
        End Get
    End Property

#Region "Standard Date Attributes"

    Public ReadOnly Property CreationDate As DateTimeOffset? Implements IWorksheet.CreationDate
        Get
            Return InternalDTO.CreationDate
        End Get
    End Property

    Public Property Date1 As DateTimeOffset? Implements IWorksheet.Date1
        Get
            Return InternalDTO.Date1
        End Get
        Set(value As DateTimeOffset?)
            ' Object.Equals on the boxed nullables treats two Nothing values as equal. Setting
            ' Nothing over Nothing therefore neither writes nor notifies, while Nothing over a
            ' date does both.
            If Not Object.Equals(value, Date1) Then
                ' The setter writes through WorksheetHeaderDTO. DirectCast throws
                ' InvalidCastException if InternalDTO is not of that type.
                DirectCast(InternalDTO, WorksheetHeaderDTO).Date1 = value
                ' Raised only after the DTO holds the new value, so a listener that reads Date1
                ' back sees the update.
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Date2 through Date5 repeat the Date1 pattern: compare, write to the header DTO, then notify.
    ''' </summary>
    Public Property Date2 As DateTimeOffset? Implements IWorksheet.Date2
        Get
            Return InternalDTO.Date2
        End Get
        Set(value As DateTimeOffset?)
            If Not Object.Equals(value, Date2) Then
                DirectCast(InternalDTO, WorksheetHeaderDTO).Date2 = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property Date3 As DateTimeOffset? Implements IWorksheet.Date3
        Get
            Return InternalDTO.Date3
        End Get
        Set(value As DateTimeOffset?)
            If Not Object.Equals(value, Date3) Then
                DirectCast(InternalDTO, WorksheetHeaderDTO).Date3 = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property Date4 As DateTimeOffset? Implements IWorksheet.Date4
        Get
            Return InternalDTO.Date4
        End Get
        Set(value As DateTimeOffset?)
            If Not Object.Equals(value, Date4) Then
                DirectCast(InternalDTO, WorksheetHeaderDTO).Date4 = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property Date5 As DateTimeOffset? Implements IWorksheet.Date5
        Get
            Return InternalDTO.Date5
        End Get
        Set(value As DateTimeOffset?)
            If Not Object.Equals(value, Date5) Then
                DirectCast(InternalDTO, WorksheetHeaderDTO).Date5 = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

#End Region

    Public ReadOnly Property Description As String Implements IWorksheet.Description
        Get
            Return InternalDTO.Description
        End Get
    End Property

    Public ReadOnly Property Complete As NullableBool Implements IWorksheet.Complete
        Get
            Return InternalDTO.Complete
        End Get
    End Property

    ''' <summary>
    ''' ExecutionEndDate and ExecutionStartDate follow the same compare, write and notify steps as
    ''' the numbered dates.
    ''' </summary>
    Public Property ExecutionEndDate As DateTimeOffset? Implements IWorksheet.ExecutionEndDate
        Get
            Return InternalDTO.ExecutionEndDate
        End Get
        Set(value As DateTimeOffset?)
            If Not Object.Equals(value, ExecutionEndDate) Then
                DirectCast(InternalDTO, WorksheetHeaderDTO).ExecutionEndDate = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property ExecutionStartDate As DateTimeOffset? Implements IWorksheet.ExecutionStartDate
        Get
            Return InternalDTO.ExecutionStartDate
        End Get
        Set(value As DateTimeOffset?)
            If Not Object.Equals(value, ExecutionStartDate) Then
                DirectCast(InternalDTO, WorksheetHeaderDTO).ExecutionStartDate = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>Property is readonly</summary>
    Public ReadOnly Property ID As Decimal? Implements IWorksheet.ID
        Get
            Return InternalDTO.ID
        End Get
    End Property

    Public ReadOnly Property LifeCycleDescription As String Implements IWorksheet.LifeCycleDescription
        Get
            Return InternalDTO.LifeCycleDescription
        End Get
    End Property

    Public ReadOnly Property ObjectType As ObjectType Implements IWorksheet.ObjectType
        Get
            Return InternalDTO.ObjectType
        End Get
    End Property

    Public Property Priority As Decimal? Implements IWorksheet.Priority
        Get
            Return InternalDTO.Priority
        End Get
        Set(value As Decimal?)
            ' Equality is decided by the IsEqualTo extension rather than Object.Equals. The write
            ' and notification happen only when it reports a difference.
            If Not value.IsEqualTo(Priority) Then
                DirectCast(InternalDTO, WorksheetHeaderDTO).Priority = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>Property is readonly</summary>
    Public ReadOnly Property ShortDescription As String Implements IWorksheet.ShortDescription
        Get
            ' Returns the DTO's CodeMask, not Description. GetExportTitle depends on this value.
            Return InternalDTO.CodeMask
        End Get
    End Property

    Public ReadOnly Property MinRows As Decimal? Implements IWorksheet.MinRows
        Get
            Return InternalDTO.MinRows
        End Get
    End Property

    Public ReadOnly Property MaxRows As Decimal? Implements IWorksheet.MaxRows
        Get
            Return InternalDTO.MaxRows
        End Get
    End Property

    Public ReadOnly Property StatusDescription As String Implements IWorksheet.StatusDescription
        Get
            Return InternalDTO.StatusDescription
        End Get
    End Property

    Public Property WorksheetClass As String Implements IWorksheet.WorksheetClass
        Get
            Return InternalDTO.WorksheetClass
        End Get
        Set(value As String)
            ' String.Compare treats two Nothing values as equal but orders Nothing before an empty
            ' string. Setting "" over Nothing therefore counts as a change and notifies.
            If String.Compare(value, WorksheetClass) <> 0 Then
                DirectCast(InternalDTO, WorksheetHeaderDTO).WorksheetClass = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public ReadOnly Property WorksheetType As Decimal? Implements IWorksheet.WorksheetType
        Get
            ' The worksheet type is the template id. The type description and version below also
            ' come from the template fields.
            Return InternalDTO.TemplateId
        End Get
    End Property

    Public ReadOnly Property WorksheetTypeDescription As String Implements IWorksheet.WorksheetTypeDescription
        Get
            Return InternalDTO.TemplateShortDescription
        End Get
    End Property

    Public ReadOnly Property WorksheetTypeVersion As Decimal? Implements IWorksheet.WorksheetTypeVersion
        Get
            Return InternalDTO.TemplateVersion
        End Get
    End Property

#End Region

#Region "Related objects"

    Public ReadOnly Property Attributes As IReadOnlyCollection(Of IAttribute) Implements IWorksheet.Attributes
        Get
            ' Refetches when the list is Nothing or empty. A worksheet with no attributes
            ' therefore queries the factory on every read.
            If InternalDTO.Attributes Is Nothing OrElse Not InternalDTO.Attributes.Any() Then
                InternalDTO.Attributes = InstanceAPI.BusinessObjectFactory.WorksheetAttributes.GetHeaders(InternalDTO.ID).ToList()
                ' Runs after the DTO's collection is replaced, as in AccessRights and InfoCards.
                ' The Samples getter does not call it.
                UpdateCopy(InternalDTO)
            End If
            ' Passes Me as the owner, so the wrappers it builds are tied to this worksheet.
            Return WrapperConverter.GetAttributes(Of RndvWsAu)(InternalDTO.Attributes, Me.API, Me)
        End Get
    End Property

    Public ReadOnly Property AccessRights As IReadOnlyCollection(Of IAccessRight) Implements IWorksheet.AccessRights
        Get
            ' Loading is keyed on the field, not on InternalDTO.AccessRights, so the factory is
            ' queried at most once per wrapper instance.
            If mAccessRights Is Nothing Then
                mAccessRights = InstanceAPI.BusinessObjectFactory.WorksheetAccessRights.GetHeaders(InternalDTO.ID)
                ' The same list is stored on the DTO, and the returned wrappers are built from
                ' that DTO copy.
                InternalDTO.AccessRights = mAccessRights
                UpdateCopy(InternalDTO)
            End If
            Return WrapperConverter.GetAccessRights(InternalDTO.AccessRights, Me.API, Me)
        End Get
    End Property

    Public ReadOnly Property Samples As IReadOnlyCollection(Of ISample) Implements IWorksheet.Samples
        Get
            If mSamples Is Nothing Then
                ' Fetches the worksheet's sample ids, then resolves each id through the session
                ' cache, which returns a cached SampleFullDTO or adds one. For example, ids 10 and
                ' 11 give two DTOs in that order. A Nothing id makes .Value throw
                ' InvalidOperationException, and a session that is not an IBusinessLayerSession
                ' makes DirectCast throw.
                Dim lSamples As List(Of SampleFullDTO) = InstanceAPI.BusinessObjectFactory.Worksheet.GetSamples(DirectCast(InternalDTO, WorksheetHeaderDTO).ID).ToList().Select(
                    Function(lSampleId As Decimal?) DirectCast(InstanceAPI.BusinessObjectFactory.GenericFactorySession, IBusinessLayerSession).Cache.GetOrAddSampleFullDTO(lSampleId.Value, InstanceAPI.BusinessObjectFactory, Nothing)).ToList()
                mSamples = lSamples
                ' Stored on the DTO so the conversion below reads the list it was just given.
                InternalDTO.Samples = mSamples
            End If
            ' Unlike the other related collections, no owner object is passed to the converter
            ' here.
            Return WrapperConverter.GetSamples(InternalDTO.Samples, Me.API)
        End Get
    End Property

    Public ReadOnly Property InfoCards As IReadOnlyCollection(Of IInfoCard) Implements IWorksheet.InfoCards
        Get
            ' Like Attributes, an empty info card list triggers a fresh GetAll on every read.
            If InternalDTO.InfoCards Is Nothing OrElse Not InternalDTO.InfoCards.Any() Then
                InternalDTO.InfoCards = InstanceAPI.BusinessObjectFactory.WorksheetInfoCards.GetAll(InternalDTO.ID)
                UpdateCopy(InternalDTO)
            End If
            ' The three type arguments select the record types the converter uses for cards, their
            ' attributes and their items.
            Return WrapperConverter.GetInfoCards(Of RndvWsIc, RndvWsIcAu, RndvWsIi)(InternalDTO.InfoCards, Me.API, Me)
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Auto-property that fulfils ISynchronizable. The constructor sets it to True.
    ''' </summary>
    Public Property DataLayerSyncronizationEnabled As Boolean Implements Global.RnD.Model.BaseTypes.ISynchronizable.DataLayerSyncronizationEnabled

#Region "Methods"

    Public Function GetExportTitle() As String Implements IWorksheet.GetExportTitle
        ' The export title is ShortDescription, which means the DTO's CodeMask.
        Return ShortDescription
    End Function

#End Region

End Class
End Namespace
