' Exposes a stored info field definition's DTO through the IInfoFieldDefinition interface, so
' callers read and edit it without handling the DTO themselves. Identity, version, lifecycle,
' status, activity, comment and modification-rights values are read-only pass-throughs. Layout,
' display, flag, value and validity fields have setters that write InternalDTO and raise
' NotifyPropertyChanged, most of them only when the new value really differs. The value list,
' documents, attributes and access rights are converted through WrapperConverter on every read.
' CommitChanges hands this wrapper to the instance API's SaveInfoFieldDefinition to persist what
' the setters stored.
Imports System.Collections.Generic
Imports RnD.API
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Model
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.ExtensionMethods
Imports RnD.Customizations.Interfaces
Imports RnD.Model.EF
Imports DBCommon = RnD.BusinessLayer.Interfaces.ExtensionMethods.ExtensionMethods
Imports RnD.Utilities

Namespace Model
''' <summary>
''' Declares no fields of its own. Every property reads or writes the InternalDTO supplied by the
''' CustomizationObject base class.
''' </summary>
Friend Class InfoFieldDefinition
    Inherits CustomizationObject(Of InfoFieldFullDTO, RndvIe)
    Implements IInfoFieldDefinition

    ''' <summary>
    ''' Adds no state or checks of its own beyond what the base constructor does with the DTO and
    ''' API.
    ''' </summary>
    Public Sub New(ByVal aInfoFieldDTO As InfoFieldFullDTO, ByVal aApi As IAPI)
        MyBase.New(aInfoFieldDTO, aApi)
    End Sub

    Public ReadOnly Property ID As Decimal? Implements IInfoFieldDefinition.ID
        Get
            Return InternalDTO.ID
        End Get
    End Property

    Public ReadOnly Property ShortDescription As String Implements IInfoFieldDefinition.ShortDescription
        Get
            Return InternalDTO.ShortDescription
        End Get
    End Property

    Public ReadOnly Property InfoFieldNodeNumber As Decimal? Implements IInfoFieldDefinition.InfoFieldNodeNumber
        Get
            Return InternalDTO.InfoFieldNodeNumber
        End Get
    End Property

    ''' <summary>
    ''' The interface calls this InfoFieldVersion, but it is backed by the DTO's generic
    ''' ObjectVersion. The DTO has no separate info field version.
    ''' </summary>
    Public ReadOnly Property InfoFieldVersion As Decimal? Implements IInfoFieldDefinition.InfoFieldVersion
        Get
            Return InternalDTO.ObjectVersion
        End Get
    End Property

    Public ReadOnly Property LifeCycleDescription As String Implements IInfoFieldDefinition.LifeCycleDescription
        Get
            Return InternalDTO.LifeCycleDescription
        End Get
    End Property

    Public ReadOnly Property StatusDescription As String Implements IInfoFieldDefinition.StatusDescription
        Get
            Return InternalDTO.StatusDescription
        End Get
    End Property

    Public ReadOnly Property LifeCycleVersion As Decimal? Implements IInfoFieldDefinition.LifeCycleVersion
        Get
            Return InternalDTO.LifeCycleVersion
        End Get
    End Property

    Public ReadOnly Property LifeCycle As Decimal? Implements IInfoFieldDefinition.LifeCycle
        Get
            Return InternalDTO.LifeCycle
        End Get
    End Property

    Public ReadOnly Property Status As Decimal? Implements IInfoFieldDefinition.Status
        Get
            Return InternalDTO.Status
        End Get
    End Property

    Public Property LookUpPtr As LookUpPtrIE Implements IInfoFieldDefinition.LookUpPtr
        Get
            Return InternalDTO.LookUpPtr
        End Get
        Set(ByVal aValue As LookUpPtrIE)
            ' Compares through the IsEqualTo extension, so assigning the current pointer again
            ' neither rewrites the DTO nor raises a change notification.
            If aValue.IsEqualTo(InternalDTO.LookUpPtr) = False Then
                InternalDTO.LookUpPtr = aValue
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property Align As String Implements IInfoFieldDefinition.Align
        Get
            Return InternalDTO.Align
        End Get
        Set(ByVal aValue As String)
            ' String.Compare is case- and culture-sensitive and orders Nothing before every
            ' string. So assigning "" over a stored Nothing, or "AB" over "ab", counts as a change
            ' and notifies, while the same text does nothing. Every setter here that uses
            ' String.Compare follows this rule.
            If String.Compare(aValue, InternalDTO.Align) <> 0 Then
                InternalDTO.Align = aValue
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property InfoFieldValue As String Implements IInfoFieldDefinition.InfoFieldValue
        Get
            Return InternalDTO.InfoFieldValue
        End Get
        Set(ByVal aValue As String)
            If String.Compare(aValue, InternalDTO.InfoFieldValue) <> 0 Then
                InternalDTO.InfoFieldValue = aValue
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property Format As String Implements IInfoFieldDefinition.Format
        Get
            Return InternalDTO.Format
        End Get
        Set(ByVal aValue As String)
            If String.Compare(aValue, InternalDTO.Format) <> 0 Then
                InternalDTO.Format = aValue
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property PositionX As Decimal Implements IInfoFieldDefinition.PositionX
        Get
            Return InternalDTO.PositionX
        End Get
        Set(ByVal aValue As Decimal)
            ' Decimal.CompareTo compares numeric value and ignores scale. Setting 1.00 over a
            ' stored 1.0 returns 0, leaves 1.0 in the DTO and raises no notification. PositionY,
            ' DisplayLength and DisplayRows behave the same way.
            If aValue.CompareTo(InternalDTO.PositionX) <> 0 Then
                InternalDTO.PositionX = aValue
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property PositionY As Decimal Implements IInfoFieldDefinition.PositionY
        Get
            Return InternalDTO.PositionY
        End Get
        Set(ByVal aValue As Decimal)
            If aValue.CompareTo(InternalDTO.PositionY) <> 0 Then
                InternalDTO.PositionY = aValue
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property IsProtected As ThreeState Implements IInfoFieldDefinition.IsProtected
        Get
            Return InternalDTO.IsProtected
        End Get
        Set(ByVal aValue As ThreeState)
            ' Like IsMandatory and IsHidden, this ThreeState setter relies on the IsEqualTo
            ' extension for its change test.
            If aValue.IsEqualTo(InternalDTO.IsProtected) = False Then
                InternalDTO.IsProtected = aValue
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property IsMandatory As ThreeState Implements IInfoFieldDefinition.IsMandatory
        Get
            Return InternalDTO.IsMandatory
        End Get
        Set(ByVal aValue As ThreeState)
            If aValue.IsEqualTo(InternalDTO.IsMandatory) = False Then
                InternalDTO.IsMandatory = aValue
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property IsHidden As ThreeState Implements IInfoFieldDefinition.IsHidden
        Get
            Return InternalDTO.IsHidden
        End Get
        Set(ByVal aValue As ThreeState)
            If aValue.IsEqualTo(InternalDTO.IsHidden) = False Then
                InternalDTO.IsHidden = aValue
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property DisplayTitle As String Implements IInfoFieldDefinition.DisplayTitle
        Get
            Return InternalDTO.DisplayTitle
        End Get
        Set(ByVal aValue As String)
            If String.Compare(aValue, InternalDTO.DisplayTitle) <> 0 Then
                InternalDTO.DisplayTitle = aValue
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property DisplayLength As Decimal Implements IInfoFieldDefinition.DisplayLength
        Get
            Return InternalDTO.DisplayLength
        End Get
        Set(ByVal aValue As Decimal)
            If aValue.CompareTo(InternalDTO.DisplayLength) <> 0 Then
                InternalDTO.DisplayLength = aValue
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property DisplayType As DisplayType Implements IInfoFieldDefinition.DisplayType
        Get
            Return InternalDTO.DisplayType
        End Get
        Set(ByVal aValue As DisplayType)
            If aValue.IsEqualTo(InternalDTO.DisplayType) = False Then
                InternalDTO.DisplayType = aValue
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property DisplayRows As Decimal Implements IInfoFieldDefinition.DisplayRows
        Get
            Return InternalDTO.DisplayRows
        End Get
        Set(ByVal aValue As Decimal)
            If aValue.CompareTo(InternalDTO.DisplayRows) <> 0 Then
                InternalDTO.DisplayRows = aValue
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property InfoFieldClass As String Implements IInfoFieldDefinition.InfoFieldClass
        Get
            Return InternalDTO.InfoFieldClass
        End Get
        Set(ByVal aValue As String)
            If String.Compare(aValue, InternalDTO.InfoFieldClass) <> 0 Then
                InternalDTO.InfoFieldClass = aValue
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property LogHistory As NullableBool Implements IInfoFieldDefinition.LogHistory
        Get
            Return InternalDTO.LogHistory
        End Get
        Set(ByVal aValue As NullableBool)
            If aValue.IsEqualTo(InternalDTO.LogHistory) = False Then
                InternalDTO.LogHistory = aValue
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public ReadOnly Property AllowModify As AllowModify Implements IInfoFieldDefinition.AllowModify
        Get
            Return InternalDTO.AllowModify
        End Get
    End Property

    Public ReadOnly Property IsActive As NullableBool Implements IInfoFieldDefinition.IsActive
        Get
            Return InternalDTO.Active
        End Get
    End Property

    Public Property SqlValue As String Implements IInfoFieldDefinition.SqlValue
        Get
            Return InternalDTO.SqlValue
        End Get
        Set(ByVal aValue As String)
            If String.Compare(aValue, InternalDTO.SqlValue) <> 0 Then
                InternalDTO.SqlValue = aValue
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property ValueList As List(Of IValueListItem) Implements IInfoFieldDefinition.ValueList
        Get
            ' Each read converts the DTO's stored items through WrapperConverter rather than
            ' returning a field held by this wrapper.
            Return WrapperConverter.GetValueList(InternalDTO.ValueList)
        End Get
        Set(value As List(Of IValueListItem))
            ' Unlike the other setters there is no equality check. Any assignment replaces the DTO
            ' list with the converted items and raises NotifyPropertyChanged, even when the items
            ' are unchanged. ToList materialises the converted sequence before it is stored.
            InternalDTO.ValueList = WrapperConverter.SetValueList(value).ToList
            Me.NotifyPropertyChanged()
        End Set
    End Property

    Public Property EffectiveFrom As DateTimeOffset? Implements IInfoFieldDefinition.EffectiveFrom
        Get
            Return InternalDTO.EffectiveFrom
        End Get
        Set(aValue As DateTimeOffset?)
            ' Object.Equals treats two Nothing values as equal and Nothing against a date as
            ' different. For two dates it compares the instant, so setting 10:00 +02:00 over a
            ' stored 08:00 +00:00 is not a change, and the stored offset stays +00:00.
            ' EffectiveTill uses the same test.
            If Object.Equals(aValue, InternalDTO.EffectiveFrom) = False Then
                InternalDTO.EffectiveFrom = aValue
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property EffectiveTill As DateTimeOffset? Implements IInfoFieldDefinition.EffectiveTill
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

    Public Property ValidationCustomFunction As String Implements IInfoFieldDefinition.ValidationCustomFunction
        Get
            Return InternalDTO.ValidationCF
        End Get
        Set(ByVal aValue As String)
            ' Checked with the IsEqualTo extension rather than String.Compare. Whether case or
            ' Nothing versus empty counts as a change here therefore depends on that extension,
            ' not on the rule the other string setters follow.
            If aValue.IsEqualTo(InternalDTO.ValidationCF) = False Then
                InternalDTO.ValidationCF = aValue
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property InheritAttribute As ThreeState Implements IInfoFieldDefinition.InheritAttribute
        Get
            Return InternalDTO.InheritAttribute
        End Get
        Set(ByVal value As ThreeState)
            ' Uses the <> operator directly instead of IsEqualTo as the other ThreeState setters
            ' do. A different value is written and reported; the same value is ignored.
            If value <> InternalDTO.InheritAttribute Then
                InternalDTO.InheritAttribute = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public ReadOnly Property CommentRequired As NullableBool Implements IInfoFieldDefinition.CommentRequired
        Get
            Return InternalDTO.CommentRequired
        End Get
    End Property


    Public ReadOnly Property Documents As IReadOnlyCollection(Of IDocument) Implements IInfoFieldDefinition.Documents
        Get
            ' Read-only on the interface. Each read passes the DTO's document records, the API and
            ' this definition to WrapperConverter.
            Return WrapperConverter.GetDocuments(InternalDTO.Documents, API, Me)
        End Get
    End Property

    Public ReadOnly Property Attributes As IReadOnlyCollection(Of IAttribute) Implements IInfoFieldDefinition.Attributes
        Get
            ' Same conversion pattern as Documents, with RndvIeAu as the type argument, where
            ' InfoProfile passes RndvIpAu for its own attributes.
            Return WrapperConverter.GetAttributes(Of RndvIeAu)(InternalDTO.Attributes, API, Me)
        End Get
    End Property

    Public ReadOnly Property AccessRights As IReadOnlyCollection(Of IAccessRight) Implements IInfoFieldDefinition.AccessRights
        Get
            Return WrapperConverter.GetAccessRights(InternalDTO.AccessRights, API, Me)
        End Get
    End Property

    ''' <summary>
    ''' Overrides the base class's commit step. Saving is delegated to the instance API with this
    ''' wrapper, so SaveInfoFieldDefinition receives the values the setters above wrote into
    ''' InternalDTO.
    ''' </summary>
    Friend Overrides Sub CommitChanges()
        InstanceAPI.SaveInfoFieldDefinition(Me)
    End Sub
End Class
End Namespace
