' Exposes a stored info profile's DTO through IInfoProfile, following the same pattern as the info
' field definition wrapper. Identity, version, status, lifecycle, activity, access right and
' modification rights are read-only. Description, validity dates, class, flags, history logging
' and window size have setters that write InternalDTO only on a real change and then raise
' NotifyPropertyChanged. Attributes and access rights are converted through WrapperConverter on
' every read, with the API and this object passed along. CommitChanges persists through the
' instance API's SaveInfoProfile.
Imports System.Collections.Generic
Imports RnD.API
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.ExtensionMethods
Imports RnD.Customizations.Interfaces
Imports RnD.Model.EF
Imports DBCommon = RnD.BusinessLayer.Interfaces.ExtensionMethods.ExtensionMethods
Imports RnD.Utilities

Namespace Model
''' <summary>
''' Declares no fields; all state lives in InternalDTO from the CustomizationObject base. It has no
''' value list, documents or layout properties, and instead carries a window size.
''' </summary>
Friend Class InfoProfile
    Inherits CustomizationObject(Of InfoProfileFullDTO, RndvIp)
    Implements IInfoProfile

    Public Sub New(ByVal aInfoProfileFullDTO As InfoProfileFullDTO, ByVal aApi As IAPI)
        MyBase.New(aInfoProfileFullDTO, aApi)
    End Sub

    Public ReadOnly Property ID As Decimal? Implements IInfoProfile.ID
        Get
            Return InternalDTO.ID
        End Get
    End Property

    ''' <summary>
    ''' Backed by the DTO's ObjectVersion, the same source InfoFieldDefinition uses for its version.
    ''' </summary>
    Public ReadOnly Property Version As Decimal? Implements IInfoProfile.Version
        Get
            Return InternalDTO.ObjectVersion
        End Get
    End Property

    Public ReadOnly Property Status As Decimal? Implements IInfoProfile.Status
        Get
            Return InternalDTO.Status
        End Get
    End Property

    Public ReadOnly Property AllowModify As AllowModify Implements IInfoProfile.AllowModify
        Get
            Return InternalDTO.AllowModify
        End Get
    End Property

    Public ReadOnly Property IsActive As NullableBool Implements IInfoProfile.IsActive
        Get
            Return InternalDTO.Active
        End Get
    End Property

    ''' <summary>
    ''' A single access-right value read from the DTO, separate from the AccessRights collection
    ''' below. It has no setter here.
    ''' </summary>
    Public ReadOnly Property AccessRight As Common.Enums.AccessRight Implements IInfoProfile.AccessRight
        Get
            Return InternalDTO.AccessRight
        End Get
    End Property

    Public Property Description As String Implements IInfoProfile.Description
        Get
            Return InternalDTO.Description
        End Get
        Set(value As String)
            ' String.Compare is case- and culture-sensitive and places Nothing before "". Changing
            ' "ab" to "AB", or Nothing to "", is written and notified; InfoProfileClass follows
            ' the same rule.
            If String.Compare(value, InternalDTO.Description) <> 0 Then
                InternalDTO.Description = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property EffectiveFrom As DateTimeOffset? Implements IInfoProfile.EffectiveFrom
        Get
            Return InternalDTO.EffectiveFrom
        End Get
        Set(aValue As DateTimeOffset?)
            ' Object.Equals compares DateTimeOffset instants, not offsets. So 10:00 +02:00 over a
            ' stored 08:00 +00:00 is not a change and keeps the old offset. EffectiveTill works
            ' the same way.
            If Object.Equals(aValue, InternalDTO.EffectiveFrom) = False Then
                InternalDTO.EffectiveFrom = aValue
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property EffectiveTill As DateTimeOffset? Implements IInfoProfile.EffectiveTill
        Get
            Return InternalDTO.EffectiveTill
        End Get
        Set(aValue As DateTimeOffset?)
            If Object.Equals(aValue, InternalDTO.EffectiveTill) = False Then
                InternalDTO.EffectiveTill = aValue
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property InfoProfileClass As String Implements IInfoProfile.InfoProfileClass
        Get
            Return InternalDTO.InfoProfileClass
        End Get
        Set(value As String)
            If String.Compare(value, InternalDTO.InfoProfileClass) <> 0 Then
                InternalDTO.InfoProfileClass = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property IsHidden As ThreeState Implements IInfoProfile.IsHidden
        Get
            Return InternalDTO.IsHidden
        End Get
        Set(ByVal value As ThreeState)
            ' IsProtected and LogHistory use the same IsEqualTo test, so re-assigning the stored
            ' value raises no notification.
            If value.IsEqualTo(InternalDTO.IsHidden) = False Then
                InternalDTO.IsHidden = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property IsProtected As ThreeState Implements IInfoProfile.IsProtected
        Get
            Return InternalDTO.IsProtected
        End Get
        Set(ByVal value As ThreeState)
            If value.IsEqualTo(InternalDTO.IsProtected) = False Then
                InternalDTO.IsProtected = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property LogHistory As NullableBool Implements IInfoProfile.LogHistory
        Get
            Return InternalDTO.LogHistory
        End Get
        Set(ByVal aValue As NullableBool)
            If aValue.IsEqualTo(InternalDTO.LogHistory) = False Then
                InternalDTO.LogHistory = aValue
                NotifyPropertyChanged()
            End If
        End Set
    End Property


    Public Property WindowSizeX As Decimal Implements IInfoProfile.WindowSizeX
        Get
            Return InternalDTO.WinSizeX
        End Get
        Set(ByVal value As Decimal)
            ' Decimal comparison ignores scale, so 800.0 over a stored 800 is not a change. The
            ' interface name WindowSizeX maps to the DTO's WinSizeX, and WindowSizeY to WinSizeY.
            If value.CompareTo(InternalDTO.WinSizeX) <> 0 Then
                InternalDTO.WinSizeX = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property WindowSizeY As Decimal Implements IInfoProfile.WindowSizeY
        Get
            Return InternalDTO.WinSizeY
        End Get
        Set(ByVal value As Decimal)
            If value.CompareTo(InternalDTO.WinSizeY) <> 0 Then
                InternalDTO.WinSizeY = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public ReadOnly Property LifeCycle As Decimal? Implements IInfoProfile.LifeCycle
        Get
            Return InternalDTO.LifeCycle
        End Get
    End Property

    Public ReadOnly Property LifeCycleVersion As Decimal? Implements IInfoProfile.LifeCycleVersion
        Get
            Return InternalDTO.LifeCycleVersion
        End Get
    End Property

    Public ReadOnly Property Attributes As IReadOnlyCollection(Of IAttribute) Implements IInfoProfile.Attributes
        Get
            ' Converted on every read with RndvIpAu as the type argument, while
            ' InfoFieldDefinition uses RndvIeAu. The API and this profile are passed along.
            Return WrapperConverter.GetAttributes(Of RndvIpAu)(InternalDTO.Attributes, API, Me)
        End Get
    End Property

    Public ReadOnly Property AccessRights As IReadOnlyCollection(Of IAccessRight) Implements IInfoProfile.AccessRights
        Get
            Return WrapperConverter.GetAccessRights(InternalDTO.AccessRights, API, Me)
        End Get
    End Property

    ''' <summary>
    ''' Overrides the base commit step by handing this wrapper, with the values its setters wrote
    ''' into InternalDTO, to the instance API's SaveInfoProfile.
    ''' </summary>
    Friend Overrides Sub CommitChanges()
        InstanceAPI.SaveInfoProfile(Me)
    End Sub

End Class
End Namespace
