' Wraps an InfoFieldFullDTO as an IInfoField that belongs to a parent customization object, and
' reads and writes every property straight through to the DTO. Most setters write only when the
' new value differs, then raise NotifyPropertyChanged. The setters that carry values (text and
' numeric value, protection, hidden, SQL value, value list, spreadsheet) also report through
' ValueChanged under the keys in the Constants region. The bill of material, component list and
' parameter grid wrappers are built on first access, the first and last possibly loaded on demand,
' and the change-tracking methods forward to whichever of them exists. Translations go through the
' multi-language factory against the Entity resolved in the Base part, with property names adapted
' in each direction.
Imports RnD.Common
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Model
Imports RnD.Common.Utilities
Imports RnD.Customizations.Interfaces
Imports RnD.Model.BaseTypes
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Model.Belmebex
Imports RnD.SpecificationEnums
Imports RnD.Utilities
Imports System.Data.Entity
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.ExtensionMethods


Namespace Model

    Partial Friend Class InfoField(Of TInfoFieldEntityType As {Class, IEntity, IInfoFieldEntity, IHasLanguageEntity})
        Implements IInfoField

#Region "Constants"

        ' Process Value changes
        Private Shared ReadOnly mIsProtected_STR As String = "IsProtected"
        ''' <summary>
        ''' Together with mIsProtected_STR, these are the keys passed to ValueChanged by the
        ''' IsProtected, IsHidden, SqlValue and ValueList setters. Editing a string here changes the
        ''' key that is reported.
        ''' </summary>
        Private Shared ReadOnly mIsHidden_STR As String = "IsHidden"
        Private Shared ReadOnly mSqlValue_STR As String = "SqlValue"
        Private Shared ReadOnly mValueList_STR As String = "ValueList"

        '' Nested Objects
        Private Shared ReadOnly mInfoFieldValue_STR As String = "InfoFieldValue"
        ''' <summary>
        ''' The numeric value is reported under "InfoFieldValueF", a key separate from the text
        ''' value's, so the two kinds of change stay apart.
        ''' </summary>
        Private Shared ReadOnly mInfoFieldValue_NUMERIC As String = "InfoFieldValueF"

        Private Shared ReadOnly mSpreadSheet_STR As String = "SpreadSheet"

        ''' <summary>
        ''' Keys under which SyncChanges stores a nested object's change set in this field's own
        ''' ChangeSet.
        ''' </summary>
        Private Shared ReadOnly mComponentList_STR As String = "ComponentList"
        Private Shared ReadOnly mBillOfMaterial_STR As String = "BillOfMaterial"
        Private Shared ReadOnly mPPSG_STR As String = "PPSG"

#End Region

#Region "Constructors"
        ''' <summary>
        ''' Stores the parent and copies its DataLayerSyncronizationEnabled flag. The parent must
        ''' implement ISynchronizable, or the DirectCast throws InvalidCastException. With a Nothing
        ''' parent the flag keeps its default of True, but RootId would then throw, and Entity and
        ''' the on-demand loaders have no parent to work from.
        ''' </summary>
        Public Sub New(ByVal aInfoFieldDTO As InfoFieldFullDTO, aApi As RnD.API.IAPI, ByVal aParentInstance As IStandardCustomizationObject)
            MyBase.New(aInfoFieldDTO, aApi)

            _mParentInstance = aParentInstance

            If aParentInstance IsNot Nothing Then
                DataLayerSyncronizationEnabled = DirectCast(aParentInstance, ISynchronizable).DataLayerSyncronizationEnabled
            End If


        End Sub
#End Region

#Region "Properties"

        ''' <summary>
        ''' Casts the parent to IRootId, so a parent without that interface throws
        ''' InvalidCastException. The value comes from the parent, not from this field's DTO.
        ''' </summary>
        Public ReadOnly Property RootId As Decimal? Implements IInfoField.RootId
            Get
                Return DirectCast(ParentInstance, IRootId).ID
            End Get
        End Property


        Public ReadOnly Property InfoCard As Decimal? Implements IInfoField.InfoCard
            Get
                Return InternalDTO.InfoCard
            End Get
        End Property

        Public ReadOnly Property InfoCardNodeNumber As Decimal? Implements IInfoField.InfoCardNodeNumber
            Get
                Return InternalDTO.InfoCardNodeNumber
            End Get
        End Property

        Public ReadOnly Property ID As Decimal? Implements IInfoField.ID
            Get
                Return InternalDTO.ID
            End Get
        End Property

        Public ReadOnly Property LifeCycleVersion As Decimal? Implements IInfoField.LifeCycleVersion
            Get
                Return InternalDTO.LifeCycleVersion
            End Get
        End Property

        Public ReadOnly Property LifeCycle As Decimal? Implements IInfoField.LifeCycle
            Get
                Return InternalDTO.LifeCycle
            End Get
        End Property

        Public ReadOnly Property InfoFieldNodeNumber As Decimal? Implements IInfoField.InfoFieldNodeNumber
            Get
                Return InternalDTO.InfoFieldNodeNumber
            End Get
        End Property

        ''' <summary>
        ''' Read from the DTO's ObjectVersion.
        ''' </summary>
        Public ReadOnly Property InfoFieldVersion As Decimal? Implements IInfoField.InfoFieldVersion
            Get
                Return InternalDTO.ObjectVersion
            End Get
        End Property

        Public ReadOnly Property LifeCycleDescription As String Implements IInfoField.LifeCycleDescription
            Get
                Return InternalDTO.LifeCycleDescription
            End Get
        End Property

        Public ReadOnly Property StatusDescription As String Implements IInfoField.StatusDescription
            Get
                Return InternalDTO.StatusDescription
            End Get
        End Property

        Public ReadOnly Property Status As Decimal? Implements IInfoField.Status
            Get
                Return InternalDTO.Status
            End Get
        End Property

        <InfoFieldLogging(ApiLogLevel:=RnD.API.Enums.LogLevel.Standard)>
        Public ReadOnly Property Identifier As String Implements IInfoField.Identifier
            Get
                Return InternalDTO.Identifier
            End Get
        End Property

        Public ReadOnly Property ParentInstance As IStandardCustomizationObject Implements IInfoField.ParentInstance
            Get
                Return _mParentInstance
            End Get
        End Property

        Public Property LookUpPtr As LookUpPtrIE Implements IInfoField.LookUpPtr
            Get
                Return InternalDTO.LookUpPtr
            End Get
            Set(value As LookUpPtrIE)
                ' Setters in this region share one guard: compare with the current getter value,
                ' write only on a difference, and only then raise NotifyPropertyChanged. Assigning
                ' the current value therefore does nothing.
                If Not value.IsEqualTo(LookUpPtr) Then
                    InternalDTO.LookUpPtr = value

                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        <InfoFieldLogging(ApiLogLevel:=RnD.API.Enums.LogLevel.Standard)>
        Public Property ShortDescription As String Implements IInfoField.ShortDescription
            Get
                Return InternalDTO.ShortDescription
            End Get
            Set(value As String)
                ' String.Compare is culture-sensitive and case-sensitive, so "abc" to "ABC" counts
                ' as a change. Nothing sorts before every string, so Nothing to "" is also a
                ' change.
                If String.Compare(value, ShortDescription) <> 0 Then
                    InternalDTO.ShortDescription = value

                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        <InfoFieldLogging(ApiLogLevel:=RnD.API.Enums.LogLevel.Standard)>
        Public Property Align As String Implements IInfoField.Align
            Get
                Return InternalDTO.Align
            End Get
            Set(value As String)
                If String.Compare(value, Align) <> 0 Then
                    InternalDTO.Align = value

                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        <InfoFieldLogging(ApiLogLevel:=RnD.API.Enums.LogLevel.Standard)>
        Public Property InfoFieldValue As String Implements IInfoField.InfoFieldValue
            Get
                Return InternalDTO.InfoFieldValue
            End Get
            Set(value As String)
                ' The DTO is written before ValueChanged fires, so a handler that reads
                ' InfoFieldValue sees the new text. InfoFieldValueF is not touched and must be set
                ' separately.
                If String.Compare(value, InfoFieldValue) <> 0 Then
                    InternalDTO.InfoFieldValue = value

                    ValueChanged(mInfoFieldValue_STR, value)

                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        ' New property which serving faster calculation flow.
        <InfoFieldLogging(ApiLogLevel:=RnD.API.Enums.LogLevel.Standard)>
        Public Property InfoFieldValueF As Double? Implements IInfoField.InfoFieldValueF
            Get
                Return InternalDTO.InfoFieldValueF
            End Get
            Set(value As Double?)
                ' The shared Object.Equals boxes both nullables. Nothing equals Nothing, 2.0
                ' equals 2.0, and Double.NaN equals NaN, so assigning NaN again raises no events.
                If Not Equals(value, InfoFieldValueF) Then
                    InternalDTO.InfoFieldValueF = value

                    ValueChanged(mInfoFieldValue_NUMERIC, value)

                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property Format As String Implements IInfoField.Format
            Get
                Return InternalDTO.Format
            End Get
            Set(value As String)
                If String.Compare(value, Format) <> 0 Then
                    InternalDTO.Format = value

                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property PositionX As Decimal Implements IInfoField.PositionX
            Get
                Return InternalDTO.PositionX
            End Get
            Set(value As Decimal)
                ' Decimal comparison treats 1.0 and 1.00 as equal, so a change only in scale is
                ' ignored. PositionY, DisplayLength and DisplayRows behave the same way.
                If value <> PositionX Then
                    InternalDTO.PositionX = value

                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property PositionY As Decimal Implements IInfoField.PositionY
            Get
                Return InternalDTO.PositionY
            End Get
            Set(value As Decimal)
                If value <> PositionY Then
                    InternalDTO.PositionY = value

                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property IsProtected As Common.Enums.ThreeState Implements IInfoField.IsProtected
            Get
                Return InternalDTO.IsProtected
            End Get
            Set(value As Common.Enums.ThreeState)
                ' IsProtected and IsHidden report through ValueChanged, while IsMandatory below
                ' only raises NotifyPropertyChanged.
                If Not value.IsEqualTo(IsProtected) Then
                    InternalDTO.IsProtected = value

                    ValueChanged(mIsProtected_STR, value)

                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property IsMandatory As Common.Enums.ThreeState Implements IInfoField.IsMandatory
            Get
                Return InternalDTO.IsMandatory
            End Get
            Set(value As Common.Enums.ThreeState)
                If Not value.IsEqualTo(IsMandatory) Then
                    InternalDTO.IsMandatory = value

                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property IsHidden As Common.Enums.ThreeState Implements IInfoField.IsHidden
            Get
                Return InternalDTO.IsHidden
            End Get
            Set(value As Common.Enums.ThreeState)
                If Not value.IsEqualTo(IsHidden) Then
                    InternalDTO.IsHidden = value

                    ValueChanged(mIsHidden_STR, value)

                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property DisplayTitle As String Implements IInfoField.DisplayTitle
            Get
                Return InternalDTO.DisplayTitle
            End Get
            Set(value As String)
                If String.Compare(value, DisplayTitle) <> 0 Then
                    InternalDTO.DisplayTitle = value

                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property DisplayLength As Decimal Implements IInfoField.DisplayLength
            Get
                Return InternalDTO.DisplayLength
            End Get
            Set(value As Decimal)
                If value <> DisplayLength Then
                    InternalDTO.DisplayLength = value

                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property DisplayType As Common.Enums.DisplayType Implements IInfoField.DisplayType
            Get
                Return InternalDTO.DisplayType
            End Get
            Set(value As Common.Enums.DisplayType)
                If Not value.IsEqualTo(DisplayType) Then
                    ' DisplayType also decides whether BillOfMaterial and PPSG try an on-demand
                    ' load on their next read, when the DTO lacks that part.
                    InternalDTO.DisplayType = value

                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property DisplayRows As Decimal Implements IInfoField.DisplayRows
            Get
                Return InternalDTO.DisplayRows
            End Get
            Set(value As Decimal)
                If value <> DisplayRows Then
                    InternalDTO.DisplayRows = value

                    NotifyPropertyChanged()
                End If

                InternalDTO.DisplayRows = value
            End Set
        End Property

        Public Property InfoFieldClass As String Implements IInfoField.InfoFieldClass
            Get
                Return InternalDTO.InfoFieldClass
            End Get
            Set(value As String)
                If String.Compare(value, InfoFieldClass) <> 0 Then
                    InternalDTO.InfoFieldClass = value

                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property LogHistory As Common.Enums.NullableBool Implements IInfoField.LogHistory
            Get
                Return InternalDTO.LogHistory
            End Get
            Set(value As Common.Enums.NullableBool)
                If Not value.IsEqualTo(LogHistory) Then
                    InternalDTO.LogHistory = value

                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public ReadOnly Property AllowModify As Common.Enums.AllowModify Implements IInfoField.AllowModify
            Get
                ' Read-only; the value comes from the DTO's StatusAllowModify.
                Return InternalDTO.StatusAllowModify
            End Get
        End Property

        Public ReadOnly Property IsActive As Common.Enums.NullableBool Implements IInfoField.IsActive
            Get
                Return InternalDTO.Active
            End Get
        End Property

        <InfoFieldLogging(ApiLogLevel:=RnD.API.Enums.LogLevel.Standard)>
        Public Property SqlValue As String Implements IInfoField.SqlValue
            Get
                Return InternalDTO.SqlValue
            End Get
            Set(value As String)
                If String.Compare(value, SqlValue) <> 0 Then
                    InternalDTO.SqlValue = value

                    ' Same order as InfoFieldValue: the DTO is written, then ValueChanged reports
                    ' under "SqlValue", then NotifyPropertyChanged fires.
                    ValueChanged(mSqlValue_STR, value)

                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property ValueList As List(Of IValueListItem) Implements IInfoField.ValueList
            Get
                ' Each read converts the DTO list into a new List. Adding to or removing from the
                ' returned list never reaches the DTO, so assign the list back through the setter.
                Return (WrapperConverter.GetValueList(InternalDTO.ValueList)).ToList
            End Get
            Set(value As List(Of IValueListItem))
                ' No equality guard and no NotifyPropertyChanged here. Every assignment, even of
                ' an unchanged list, converts the items and reports the converted DTO list through
                ' ValueChanged.
                InternalDTO.ValueList = (WrapperConverter.SetValueList(value)).ToList

                ValueChanged(mValueList_STR, InternalDTO.ValueList)
            End Set
        End Property

        Public Property EffectiveFrom As DateTimeOffset? Implements IInfoField.EffectiveFrom
            Get
                Return InternalDTO.EffectiveFrom
            End Get
            Set(value As DateTimeOffset?)
                ' Object.Equals on DateTimeOffset? compares instants, so 12:00+02:00 equals
                ' 10:00+00:00 and a change only in offset is ignored. EffectiveTill behaves the
                ' same way.
                If Not Equals(value, EffectiveFrom) Then
                    InternalDTO.EffectiveFrom = value

                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property EffectiveTill As DateTimeOffset? Implements IInfoField.EffectiveTill
            Get
                Return InternalDTO.EffectiveTill
            End Get
            Set(value As DateTimeOffset?)
                If Not Equals(value, EffectiveTill) Then
                    InternalDTO.EffectiveTill = value

                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property ValidationCustomFunction As String Implements IInfoField.ValidationCustomFunction
            Get
                Return InternalDTO.ValidationCF
            End Get
            Set(value As String)
                ' Uses the IsEqualTo extension, unlike the other string properties, which use
                ' String.Compare.
                If Not value.IsEqualTo(ValidationCustomFunction) Then
                    InternalDTO.ValidationCF = value

                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property InheritAttribute As Common.Enums.ThreeState Implements IInfoField.InheritAttribute
            Get
                Return InternalDTO.InheritAttribute
            End Get
            Set(value As Common.Enums.ThreeState)
                If value <> InheritAttribute Then
                    InternalDTO.InheritAttribute = value

                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property RadioButtonGroup As String Implements IInfoField.RadioButtonGroup
            Get
                Return InternalDTO.RadioButtonGroup
            End Get
            Set(value As String)
                ' The VB string <> operator treats Nothing and "" as equal, so changing Nothing to
                ' "" or back leaves the DTO untouched. This differs from the String.Compare
                ' setters above.
                If value <> RadioButtonGroup Then
                    InternalDTO.RadioButtonGroup = value

                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public ReadOnly Property Documents As IReadOnlyCollection(Of IDocument) Implements IInfoField.Documents
            Get
                ' A new wrapper collection is built on every read, with this field passed as
                ' owner. AccessRights works the same way.
                Return WrapperConverter.GetDocuments(InternalDTO.Documents, API, Me)
            End Get
        End Property

        Public ReadOnly Property AccessRights As IReadOnlyCollection(Of IAccessRight) Implements IInfoField.AccessRights
            Get
                Return WrapperConverter.GetAccessRights(InternalDTO.AccessRights, API, Me)
            End Get
        End Property

        Public ReadOnly Property BoM As IBillOfMaterial Implements IInfoField.BoM
            Get
                Return _BoM
            End Get
        End Property

        Public ReadOnly Property BillOfMaterial As ISpecificationBillOfMaterial Implements IInfoField.BillOfMaterial
            Get
                ' The wrapper is built once and then reused, so replacing
                ' InternalDTO.BillOfMaterial afterwards is not reflected in the cached wrapper.
                If InternalDTO.BillOfMaterial IsNot Nothing Then
                    If mBillOfMaterial Is Nothing Then
                        mBillOfMaterial = New SpecificationBillOfMaterial(InternalDTO.BillOfMaterial, Me, API)
                    End If

                    Return mBillOfMaterial

                ElseIf InternalDTO.DisplayType = DisplayType.BillOfMaterial Then
                    ' The DTO has no bill of material, but the display type calls for one, so it
                    ' is loaded on demand. This needs an IInfoCard parent with ParentId,
                    ' ParentVersion and NodeNumber set, and this field's ID set; otherwise the
                    ' cast or .Value throws.
                    Dim lInfoCard As IInfoCard = DirectCast(ParentInstance, IInfoCard)

                    Dim lDTO = InstanceAPI.BusinessObjectFactory.Belmebex.SpecificationInfoField.GetLazy(lInfoCard.ParentId.Value, lInfoCard.ParentVersion.Value, lInfoCard.NodeNumber.Value, InternalDTO.ID.Value)

                    ' Storing the loaded part in the DTO sends later reads down the cached branch
                    ' above.
                    InternalDTO.BillOfMaterial = lDTO.BillOfMaterial

                    mBillOfMaterial = New SpecificationBillOfMaterial(InternalDTO.BillOfMaterial, Me, API)

                    Return mBillOfMaterial
                End If

                ' Any other display type without a bill of material in the DTO yields Nothing.
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property ComponentList As ISpecificationComponentList Implements IInfoField.ComponentList
            Get
                ' Unlike BillOfMaterial and PPSG, there is no on-demand load: a component list
                ' exists only if the DTO already holds one.
                If InternalDTO.ComponentList IsNot Nothing Then
                    If mComponentList Is Nothing Then
                        mComponentList = New SpecificationComponentList(InternalDTO.ComponentList, Me, API)
                    End If

                    Return mComponentList
                End If

                Return Nothing
            End Get
        End Property

        Public ReadOnly Property PPSG As IParameterProfileSpecificationGrid Implements IInfoField.PPSG
            Get
                If InternalDTO.ParameterSpecSetGrid IsNot Nothing Then
                    If mPPSG Is Nothing Then
                        mPPSG = New ParameterProfileSpecificationGrid(InternalDTO.ParameterSpecSetGrid, Me, API)
                    End If

                    Return mPPSG

                ElseIf InternalDTO.DisplayType = Enums.DisplayType.ParameterProfileGrid Then
                    ' Same on-demand load as BillOfMaterial, used when the display type is
                    ' ParameterProfileGrid. It fetches the field separately and keeps only its
                    ' ParameterSpecSetGrid.
                    Dim lInfoCard As IInfoCard = DirectCast(ParentInstance, IInfoCard)

                    Dim lDTO = InstanceAPI.BusinessObjectFactory.Belmebex.SpecificationInfoField.GetLazy(lInfoCard.ParentId.Value, lInfoCard.ParentVersion.Value, lInfoCard.NodeNumber.Value, InternalDTO.ID.Value)

                    InternalDTO.ParameterSpecSetGrid = lDTO.ParameterSpecSetGrid

                    mPPSG = New ParameterProfileSpecificationGrid(InternalDTO.ParameterSpecSetGrid, Me, API)

                    Return mPPSG
                End If

                Return Nothing
            End Get
        End Property


        Public Property SpreadSheet As ISpreadSheet Implements IInfoField.SpreadSheet
            Get
                ' Each read returns a fresh wrapper, so two reads give different objects over the
                ' same DTO.
                Return New SpreadSheet(InternalDTO.SpreadSheet, API)
            End Get
            Set(value As ISpreadSheet)
                ' Only the concrete SpreadSheet class is accepted; any other ISpreadSheet
                ' implementation throws InvalidCastException. There is no equality guard, so every
                ' assignment reports through ValueChanged and NotifyPropertyChanged.
                InternalDTO.SpreadSheet = DirectCast(value, SpreadSheet).InternalDTO

                ValueChanged(mSpreadSheet_STR, InternalDTO.SpreadSheet)

                NotifyPropertyChanged()
            End Set
        End Property

#End Region

#Region "Methods"

        Friend Function GetAllTranslations() As IEnumerable(Of ITranslation) Implements Global.RnD.Model.BaseTypes.ICustomizationObjectWithTranslations.GetAllTranslations
            ' Translations are fetched for the resolved Entity, so Entity must find a row. Their
            ' localized property names are renamed in place to the customization names before the
            ' same sequence is returned.
            Dim lTranslations = InstanceAPI.BusinessObjectFactory.MultiLanguage.GetTranslations(Entity)

            For Each lTranslation In lTranslations
                AdaptToCustomizationPropertyNames(lTranslation.LocalizedProperties)
            Next

            Return lTranslations
        End Function

        Friend Overrides Function GetTranslationInstance(aLanguageId As Integer) As ITranslation Implements Global.RnD.Model.BaseTypes.ICustomizationObjectWithTranslations.GetTranslationInstance
            Return MyBase.GetTranslationInstance(aLanguageId)
        End Function

        Friend Sub SaveTranslations(aTranslations As List(Of ITranslation)) Implements Global.RnD.Model.BaseTypes.ICustomizationObjectWithTranslations.SaveTranslations
            ' Renames the caller's translation property names back to entity names in place, so
            ' the objects passed in are changed. They are then written against Entity.
            For Each lTranslation In aTranslations
                AdaptToEntityPropertyNames(lTranslation.LocalizedProperties)
            Next

            InstanceAPI.BusinessObjectFactory.MultiLanguage.UpdateTranslations(Entity, aTranslations)
        End Sub

        Friend Overrides Sub CommitChanges()
            ' Saving is delegated to the API, which receives this whole field.
            InstanceAPI.SaveInfoField(Me)
        End Sub

        Friend Overrides Sub ChangeTrackingStateChanged(aEnabled As Boolean)
            ' Only the first nested object that exists gets the flag, checked in the order
            ' component list, bill of material, parameter grid. Reading BillOfMaterial or PPSG
            ' here can trigger their on-demand load when the DTO lacks that part.
            If ComponentList IsNot Nothing Then
                DirectCast(ComponentList, IHasChangeTracking).ChangeTrackingEnabled = aEnabled
            ElseIf BillOfMaterial IsNot Nothing Then
                DirectCast(BillOfMaterial, IHasChangeTracking).ChangeTrackingEnabled = aEnabled
            ElseIf PPSG IsNot Nothing Then
                DirectCast(PPSG, IHasChangeTracking).ChangeTrackingEnabled = aEnabled
            End If
        End Sub

        Public Sub SyncChanges() Implements IHasNestedObjectsWithChangeTracking.SyncChanges
            ' Same order as ChangeTrackingStateChanged. The nested object first syncs its own
            ' nested changes, then its change set is copied under its key into this field's
            ' ChangeSet. For example, a component list with one changed row fills
            ' ChangeSet("ComponentList"), and BillOfMaterial is never read. An empty or Nothing
            ' set leaves any earlier entry in place.
            If ComponentList IsNot Nothing Then
                DirectCast(ComponentList, IHasNestedObjectsWithChangeTracking).SyncChanges()

                Dim lChangeSet = ComponentList.ChangeSet

                If lChangeSet IsNot Nothing AndAlso lChangeSet.Any Then
                    DirectCast(Me, IHasChangeTracking).ChangeSet(mComponentList_STR) = lChangeSet
                End If

            ElseIf BillOfMaterial IsNot Nothing Then
                DirectCast(BillOfMaterial, IHasNestedObjectsWithChangeTracking).SyncChanges()

                Dim lChangeSet = BillOfMaterial.ChangeSet

                If lChangeSet IsNot Nothing AndAlso lChangeSet.Any Then
                    DirectCast(Me, IHasChangeTracking).ChangeSet(mBillOfMaterial_STR) = lChangeSet
                End If

            ElseIf PPSG IsNot Nothing Then
                DirectCast(PPSG, IHasNestedObjectsWithChangeTracking).SyncChanges()

                Dim lChangeSet = PPSG.ChangeSet

                If lChangeSet IsNot Nothing AndAlso lChangeSet.Any Then
                    DirectCast(Me, IHasChangeTracking).ChangeSet(mPPSG_STR) = lChangeSet
                End If
            End If
        End Sub

        Protected Overrides Sub PropagateAPI(aApi As RnD.API.IAPI)
            ' Uses the cached fields rather than the properties, so no on-demand load happens.
            ' Every wrapper already built is updated, not only the first one found.
            If mComponentList IsNot Nothing Then
                mComponentList.SetAPIInstance(aApi)
            End If

            If mPPSG IsNot Nothing Then
                DirectCast(mPPSG, ICustomizationObject).SetAPIInstance(aApi)
            End If

            If mBillOfMaterial IsNot Nothing Then
                DirectCast(mBillOfMaterial, ICustomizationObject).SetAPIInstance(aApi)
            End If
        End Sub

#End Region

    End Class
End Namespace
