' Wraps a full workspace DTO as an IWorkspace for customization code, mostly by reading
' InternalDTO fields directly. Description is the one writable property: its setter changes the
' DTO and raises a property-change notification only when the new text differs. AccessRights loads
' its list on first need through the business object factory and stores it in InitialInternalDTO
' as well, while Attributes, AccessRights and Objects are turned into interface wrappers by
' WrapperConverter on every read. CommitChanges hands the whole wrapper to the workspace
' procedures' UpdateWorkspace.
Imports RnD.API
Imports RnD.API.Procedures
Imports RnD.Common.Enums
Imports RnD.Customizations.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Model.EF

Imports RnD.Utilities
Imports RnD.Common.Extensions

Namespace Model


    Public Class Workspace
        Inherits CustomizationObject(Of WorkspaceFullDTO, EF.RndvWp)
        Implements IWorkspace

#Region "Constructor Interaction with Business Layer DTO"

        ''' <summary>
        ''' Friend, so an empty instance can only be created from inside this assembly.
        ''' </summary>
        Friend Sub New()
            MyBase.New()
        End Sub


        Public Sub New(ByVal aWorkspaceFullDTO As WorkspaceFullDTO, ByVal aApi As IAPI)
            MyBase.New(aWorkspaceFullDTO, aApi)
        End Sub

#End Region

#Region "IWorkspace interface"

        ''' <summary>
        ''' Taken straight from the DTO's StatusAllowModify, with no cast, unlike the worksheet type
        ''' wrapper.
        ''' </summary>
        Public ReadOnly Property AllowModify As AllowModify Implements IWorkspace.AllowModify
            Get
                Return Me.InternalDTO.StatusAllowModify
            End Get
        End Property


        Public ReadOnly Property IsActive As NullableBool Implements IWorkspace.IsActive
            Get
                Return Me.InternalDTO.Active
            End Get
        End Property

        Public ReadOnly Property Status As Decimal? Implements IWorkspace.Status
            Get
                Return Me.InternalDTO.Status
            End Get
        End Property

        Public ReadOnly Property ID As Decimal? Implements IWorkspace.ID
            Get
                Return Me.InternalDTO.ID
            End Get
        End Property

        Public ReadOnly Property ShortDescription As String Implements IWorkspace.ShortDescription
            Get
                Return Me.InternalDTO.ShortDescription
            End Get
        End Property

        Public Property Description As String Implements IWorkspace.Description
            Get
                Return Me.InternalDTO.Description
            End Get
            Set(value As String)
                Dim anInternalDTO As WorkspaceHeaderDTO = Me.InternalDTO
                ' String.Compare is culture-sensitive and case-sensitive here and treats Nothing
                ' as equal to Nothing and less than any string: setting "a" over "a", or Nothing
                ' over Nothing, raises no notification, while "a" over "A" does.
                If (String.Compare(value, anInternalDTO.Description) <> 0) Then
                    anInternalDTO.Description = value
                    ' Called after the DTO has been updated, so listeners that read Description
                    ' see the new value.
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public ReadOnly Property CreatedBy As Decimal? Implements IWorkspace.CreatedBy
            Get
                Return Me.InternalDTO.CreatedBy
            End Get
        End Property

        Public ReadOnly Property CreatedByUsername As String Implements IWorkspace.CreatedByUsername
            Get
                Return Me.InternalDTO.CreatedByUsername
            End Get
        End Property

        Public ReadOnly Property AccessRight As Common.Enums.AccessRight Implements IWorkspace.AccessRight
            Get
                Return Me.InternalDTO.AccessRight
            End Get
        End Property

        Public ReadOnly Property Attributes As IReadOnlyCollection(Of IAttribute) Implements IWorkspace.Attributes
            Get
                ' A new wrapper collection is built on each read from the DTO's attributes, with
                ' the API and this workspace passed along.
                Return WrapperConverter.GetAttributes(Of Model.EF.RndvWpAu)(Me.InternalDTO.Attributes, Me.API, Me)
            End Get
        End Property

        Public ReadOnly Property AccessRights As IReadOnlyCollection(Of IAccessRight) Implements IWorkspace.AccessRights
            Get
                ' Reloads whenever the list is Nothing or empty, so a workspace that has no access
                ' rights calls GetHeaders again on every read.
                If InternalDTO.AccessRights Is Nothing OrElse Not InternalDTO.AccessRights.Any Then
                    InternalDTO.AccessRights = Me.InstanceAPI.BusinessObjectFactory.WorkspaceAccessRights.GetHeaders(Me.InternalDTO.ID)
                    ' The initial snapshot also receives the loaded list, through GetDeepCopy, so
                    ' the current and initial DTOs start from the same rights.
                    Me.InitialInternalDTO.AccessRights = Me.GetDeepCopy(Of List(Of AccessRightDTO))(Me.InternalDTO.AccessRights)
                End If
                Return WrapperConverter.GetAccessRights(Me.InternalDTO.AccessRights, Me.API, Me)
            End Get
        End Property

        Public ReadOnly Property Objects As IReadOnlyCollection(Of IWorkspaceObject) Implements IWorkspace.Objects
            Get
                ' Unlike Attributes and AccessRights, only the DTO list and the API are passed,
                ' not this workspace.
                Return WrapperConverter.GetWorkspaceObjects(Me.InternalDTO.Objects, Me.API)
            End Get
        End Property

        Public ReadOnly Property LifeCycle() As Decimal? Implements IWorkspace.LifeCycle
            Get
                Return Me.InternalDTO.LifeCycle
            End Get
        End Property

        Public ReadOnly Property LifeCycleVersion() As Decimal? Implements IWorkspace.LifeCycleVersion
            Get
                Return Me.InternalDTO.LifecycleVersion
            End Get
        End Property

        Friend Overrides Sub CommitChanges()
            ' Needs the Workspace procedures behind InstanceAPI to be a WorkspaceProcedures;
            ' DirectCast throws InvalidCastException for any other implementation.
            DirectCast(Me.InstanceAPI.Workspace, WorkspaceProcedures).UpdateWorkspace(Me)
        End Sub

#End Region

    End Class
End Namespace
