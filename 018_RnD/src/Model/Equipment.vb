' Exposes an equipment record held in an EquipmentFullDTO as a read-only IEquipment. Scalar
' properties read straight from InternalDTO. Attributes, access rights and interventions load
' lazily: on first read, headers are fetched from InstanceAPI.BusinessObjectFactory when the DTO
' has none, stored in InternalDTO and as a GetDeepCopy result in InitialInternalDTO, then wrapped
' and cached in private fields. PropagateAPI pushes a new API into whichever wrappers are already
' cached, and CommitChanges delegates saving to InstanceAPI.SaveEquipment.
Imports RnD.Model.Interfaces

Namespace Model
''' <summary>
''' Public, built from a full DTO. All of its own properties are read-only.
''' </summary>
Public Class Equipment
    Inherits CustomizationObject(Of BusinessLayer.Interfaces.Model.EquipmentFullDTO, EF.RndvEq)
    Implements IEquipment

    ''' <summary>
    ''' Cached wrapper collections, where Nothing means not yet built. They are assigned only inside
    ''' their property getters and only while still Nothing, so this class never rebuilds them once
    ''' set.
    ''' </summary>
    Private mAttributes As IReadOnlyCollection(Of IAttribute) = Nothing
    Private mAccessRights As IReadOnlyCollection(Of IAccessRight) = Nothing
    Private mInterventions As IReadOnlyCollection(Of IEquipmentIntervention) = Nothing

    Public Sub New(aEquipmentFullDTO As BusinessLayer.Interfaces.Model.EquipmentFullDTO, aApi As RnD.API.IAPI)
        MyBase.New(aEquipmentFullDTO, aApi)
    End Sub

    Public ReadOnly Property ID As Decimal? Implements IEquipment.ID
        Get
            Return InternalDTO.ID
        End Get
    End Property

    ''' <summary>
    ''' Version comes from the DTO's ObjectVersion field, the same value passed as the version when
    ''' child headers are fetched below.
    ''' </summary>
    Public ReadOnly Property Version As Decimal? Implements IEquipment.Version
        Get
            Return InternalDTO.ObjectVersion
        End Get
    End Property

    Public ReadOnly Property ShortDescription As String Implements IEquipment.ShortDescription
        Get
            Return InternalDTO.ShortDescription
        End Get
    End Property


    Public ReadOnly Property Description As String Implements IEquipment.Description
        Get
            Return InternalDTO.Description
        End Get

    End Property

    Public ReadOnly Property Category As String Implements IEquipment.Category
        Get
            Return InternalDTO.Category
        End Get

    End Property

    Public ReadOnly Property SerialNumber As String Implements IEquipment.SerialNumber
        Get
            Return InternalDTO.SerialNumber
        End Get

    End Property

    Public ReadOnly Property Supplier As String Implements IEquipment.Supplier
        Get
            Return InternalDTO.Supplier
        End Get
    End Property

    Public ReadOnly Property InvestmentCost As Double? Implements IEquipment.InvestmentCost
        Get
            Return InternalDTO.InvestmentCost
        End Get
    End Property

    Public ReadOnly Property InvestmentCostUnit As String Implements IEquipment.InvestmentCostUnit
        Get
            Return InternalDTO.InvestmentCostUnit
        End Get
    End Property

    Public ReadOnly Property UsageCost As Double? Implements IEquipment.UsageCost
        Get
            Return InternalDTO.UsageCost
        End Get
    End Property

    Public ReadOnly Property UsageCostUnit As String Implements IEquipment.UsageCostUnit
        Get
            Return InternalDTO.UsageCostUnit
        End Get
    End Property

    Public ReadOnly Property InstalationDate As DateTimeOffset? Implements IEquipment.InstalationDate
        Get
            Return InternalDTO.InstalationDate
        End Get

    End Property

    Public ReadOnly Property InServiceDate As DateTimeOffset? Implements IEquipment.InServiceDate
        Get
            Return InternalDTO.InServiceDate
        End Get
    End Property

    Public ReadOnly Property OperationalConditions As String Implements IEquipment.OperationalConditions
        Get
            Return InternalDTO.OperationalConditions
        End Get
    End Property

    Public ReadOnly Property AccessRight As RnD.Common.Enums.AccessRight Implements IEquipment.AccessRight
        Get
            Return InternalDTO.AccessRight
        End Get
    End Property


    Public ReadOnly Property Status As Decimal? Implements IEquipment.Status
        Get
            Return InternalDTO.Status
        End Get
    End Property

    Public ReadOnly Property StatusDescription As String Implements IEquipment.StatusDescription
        Get
            Return InternalDTO.StatusDescription
        End Get
    End Property

    ''' <summary>
    ''' These lifecycle members implement ICustomizationObjectWithLifeCycle although only IEquipment
    ''' is listed. The compiler accepts that only because IEquipment inherits that interface.
    ''' </summary>
    Public ReadOnly Property LifeCycle As Decimal? Implements Global.RnD.Model.Interfaces.ICustomizationObjectWithLifeCycle.LifeCycle
        Get
            Return InternalDTO.LifeCycle
        End Get
    End Property

    Public ReadOnly Property LifeCycleVersion As Decimal? Implements Global.RnD.Model.Interfaces.ICustomizationObjectWithLifeCycle.LifeCycleVersion
        Get
            Return InternalDTO.LifeCycleVersion
        End Get
    End Property

    Public ReadOnly Property LifeCycleDescription As String Implements Global.RnD.Model.IEquipment.LifeCycleDescription
        Get
            Return InternalDTO.LifeCycleDescription
        End Get
    End Property

    Public ReadOnly Property AllowModify As RnD.Common.Enums.AllowModify Implements IEquipment.AllowModify
        Get
            Return InternalDTO.AllowModify
        End Get
    End Property

    Public ReadOnly Property IsActive As RnD.Common.Enums.NullableBool Implements IEquipment.IsActive
        Get
            Return InternalDTO.Active
        End Get
    End Property

    Public ReadOnly Property WarningLevel As Decimal? Implements IEquipment.WarningLevel
        Get
            Return InternalDTO.WarningLevel
        End Get
    End Property

    Public ReadOnly Property Attributes As IReadOnlyCollection(Of IAttribute) Implements IEquipment.Attributes
        Get

            ' The fetch below runs only when the DTO list is Nothing or empty. An empty result is
            ' still wrapped and cached, so equipment with no attributes makes no further queries
            ' on later reads.
            If mAttributes Is Nothing Then
                ' DTO do not contains attributes, let get it from DB
                If (InternalDTO.Attributes Is Nothing) OrElse Not InternalDTO.Attributes.Any Then
                    ' Headers are requested with the DTO's ID and ObjectVersion, passed as
                    ' nullable decimals without conversion.
                    Dim lAttributes = InstanceAPI.BusinessObjectFactory.EquipmentAttributes.GetHeaders(InternalDTO.ID, InternalDTO.ObjectVersion).ToList

                    ' The fetched list becomes the working copy. InitialInternalDTO receives
                    ' GetDeepCopy of it instead of the same list reference, so the working and
                    ' initial states start equal without sharing that reference.
                    InternalDTO.Attributes = lAttributes
                    InitialInternalDTO.Attributes = GetDeepCopy(lAttributes)
                End If

                ' Attribute wrappers receive Me as owner, while interventions below are wrapped
                ' without one.
                mAttributes = Utilities.WrapperConverter.GetAttributes(Of EF.RndvEqAu)(InternalDTO.Attributes, Me.API, Me)
            End If

            Return mAttributes

        End Get
    End Property

    Public ReadOnly Property AccessRights As IReadOnlyCollection(Of IAccessRight) Implements IEquipment.AccessRights
        Get

            If mAccessRights Is Nothing Then
                ' DTO do not contains AccessRights, let get it from DB
                If (InternalDTO.AccessRights Is Nothing) OrElse Not InternalDTO.AccessRights.Any Then

                    ' The headers returned by Get Headers method are without Priority
                    Dim lAccessRights = InstanceAPI.BusinessObjectFactory.EquipmentAccessRights.GetHeaders(InternalDTO.ID, InternalDTO.ObjectVersion).ToList

                    ' As with attributes, both DTOs are filled from the same fetch, so the working
                    ' and initial access-right lists start from identical headers.
                    InternalDTO.AccessRights = lAccessRights
                    InitialInternalDTO.AccessRights = GetDeepCopy(lAccessRights)
                End If

                mAccessRights = Utilities.WrapperConverter.GetAccessRights(InternalDTO.AccessRights, Me.API, Me)

            End If

            Return mAccessRights

        End Get
    End Property

    Public ReadOnly Property Interventions As IReadOnlyCollection(Of IEquipmentIntervention) Implements IEquipment.Interventions
        Get

            ' Unlike the two properties above, the emptiness check looks at
            ' InitialInternalDTO.Interventions, not InternalDTO. If the initial list is Nothing or
            ' empty, the working list is replaced by a fresh fetch even when it already holds
            ' items.
            If mInterventions Is Nothing Then
                ' DTO do not contains Interventions, let get it from DB
                If (InitialInternalDTO.Interventions Is Nothing) OrElse Not InitialInternalDTO.Interventions.Any Then

                    ' Convert.ToDecimal with the invariant culture turns a Nothing ID or version
                    ' into 0. For example, a record with no ID requests headers for ID 0, where
                    ' the other fetches pass Nothing through.
                    Dim lIntervention = InstanceAPI.BusinessObjectFactory.EquipmentInterventions.GetHeaders(Convert.ToDecimal(InternalDTO.ID, System.Globalization.CultureInfo.InvariantCulture), Convert.ToDecimal(InternalDTO.ObjectVersion, System.Globalization.CultureInfo.InvariantCulture)).ToList

                    InternalDTO.Interventions = lIntervention
                    InitialInternalDTO.Interventions = GetDeepCopy(lIntervention)
                End If

                ' Intervention wrappers receive only the API, with no owner object.
                mInterventions = Utilities.WrapperConverter.GetInterventions(InternalDTO.Interventions, Me.API)

            End If

            Return mInterventions

        End Get
    End Property

#Region " Internal Methods "

    ''' <summary>
    ''' Only wrappers already built are updated. A collection that was never read stays Nothing and
    ''' is skipped, and it is built with Me.API when first read.
    ''' </summary>
    Protected Overrides Sub PropagateAPI(aApi As RnD.API.IAPI)

        If (mAttributes IsNot Nothing) Then
            For Each lAttribute In mAttributes
                lAttribute.SetAPIInstance(aApi)
            Next
        End If

        If (mAccessRights IsNot Nothing) Then
            For Each lAccessRight In mAccessRights
                lAccessRight.SetAPIInstance(aApi)
            Next
        End If


        If (mInterventions IsNot Nothing) Then
            For Each lIntervention In mInterventions
                lIntervention.SetAPIInstance(aApi)
            Next
        End If

    End Sub

#End Region

#Region " Private methods "

    ''' <summary>
    ''' Delegates persistence entirely to InstanceAPI.SaveEquipment, passing this object.
    ''' </summary>
    Friend Overrides Sub CommitChanges()
        InstanceAPI.SaveEquipment(Me)
    End Sub

#End Region

End Class
End Namespace
