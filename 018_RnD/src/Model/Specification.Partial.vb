Imports RnD.BusinessLayer.Interfaces.Infra.Utility
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Interfaces
Imports RnD.Utilities

Namespace Model

    ''' <summary>
    ''' Business object for one specification. Header fields read from InternalDTO, and collections
    ''' load on first use. Each load also stores a deep copy in InitialInternalDTO so changes can be
    ''' detected against the original.
    ''' </summary>
    Public Class Specification
        Inherits CustomizationObject(Of SpecificationFullDTO, EF.RndvSp)
        Implements ISpecification

#Region "Attributes"
        ''' <summary>
        ''' Each field holds the wrappers built from InternalDTO and stays Nothing until its
        ''' property first builds it. The reset methods set it back to Nothing.
        ''' </summary>
        Private mInfoCards As IReadOnlyCollection(Of IInfoCard) 'Do not use this field directly
        Private mAttributes As IReadOnlyCollection(Of IAttribute) 'Do not use this field directly
        Private mAccessRights As IReadOnlyCollection(Of IAccessRight) 'Do not use this field directly
        Private mMaterial As IMaterial 'Do not use this field directly

#End Region


#Region "Constructors"

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(aSpecificationFullDTO As SpecificationFullDTO, aApi As API.IAPI)
            MyBase.New(aSpecificationFullDTO, aApi)
        End Sub

#End Region

#Region "Methods"

        ''part of IExportableTitle
        ''Translates to Spec
        Public Function GetExportTitle() As String Implements ISpecification.GetExportTitle
            ' The export title is the specification value.
            Return SpecificationValue
        End Function


        Friend Overrides Sub CommitChanges()
            ' DirectCast needs InstanceAPI.Specification to be a SpecificationProcedures instance
            ' and throws InvalidCastException for any other implementation.
            DirectCast(InstanceAPI.Specification, API.Procedures.SpecificationProcedures).UpdateSpecification(Me)
        End Sub


#End Region

        ''' <summary>
        ''' Defaults to True, so a new instance takes part in data layer synchronization until this
        ''' is switched off.
        ''' </summary>
        Public Property DataLayerSyncronizationEnabled As Boolean = True Implements ISpecification.DataLayerSyncronizationEnabled

#Region "Attributes"

        ''' <summary>
        '''     Attributes
        ''' </summary>
        Public ReadOnly Property Attributes As IReadOnlyCollection(Of IAttribute) Implements Global.RnD.Model.ISpecification.Attributes
            Get
                ' A nonzero count mismatch means the cached wrappers no longer match the attribute
                ' rows the context tracks locally for this specification, so the cache is dropped
                ' and rebuilt below. ID.Value is only read when a cache exists, and it throws if
                ' ID has no value.
                If mAttributes IsNot Nothing AndAlso
                    MyBase.Context.RndvScAu.Local.Where(Function(x) x.SC = ID.Value).Count <> mAttributes.Count Then
                    'The number of items in the cache is not consisten with the DB items.
                    'Accessing a Nav property somewhere in the code erased the DTO cache, therefore a reload is needed 
                    ResetAttributeCache()
                End If

                If mAttributes Is Nothing Then
                    ' An empty list is treated like Nothing, so a specification with no attributes
                    ' queries the factory each time the cache is rebuilt.
                    If (InternalDTO.Attributes Is Nothing OrElse (Not InternalDTO.Attributes.Any)) Then
                        'when there are no assigned attributes to a specification 

                        Dim lCacheAttributes As List(Of AttributeDTO) = InstanceAPI.BusinessObjectFactory.Belmebex.SpecificationAttributes.GetHeaders(InternalDTO.ID, InternalDTO.Version).ToList()

                        InternalDTO.Attributes = lCacheAttributes
                        ' The baseline gets a deep copy from the same fetch, so later edits to
                        ' InternalDTO.Attributes do not also change the original data used to
                        ' detect changes.
                        InitialInternalDTO.Attributes = GetDeepCopy(lCacheAttributes)
                    End If
                    ' The wrappers are built from InternalDTO.Attributes whether the list was
                    ' preloaded or fetched above, so the cached wrappers and the DTO list always
                    ' come from the same data.
                    mAttributes = WrapperConverter.GetAttributes(Of EF.RndvScAu)(InternalDTO.Attributes, API, Me)

                End If
                Return mAttributes
            End Get
        End Property

        ''' <summary>
        '''     Resets the internal list of attributes. Used to force fresh retrieval of the attributes
        ''' </summary>
        Public Sub ResetAttributeCache()
            ' Both levels must be cleared. Clearing only the wrappers would rebuild them from the
            ' old DTO list, and clearing only the DTO list would keep returning the old wrappers.
            ' The baseline copy is left alone and is replaced on the next load.
            mAttributes = Nothing
            InternalDTO.Attributes = Nothing
        End Sub
#End Region


#Region "InfoCards"

        ''' <summary>
        ''' As for samples, the info cards are loaded on first read and stay cached until
        ''' ResetInfoCardsGroupCache.
        ''' </summary>
        Public ReadOnly Property InfoCards As IReadOnlyCollection(Of IInfoCard) Implements ISpecification.InfoCards
            Get
                If mInfoCards Is Nothing Then
                    If InternalDTO.InfoCards Is Nothing OrElse Not InternalDTO.InfoCards.Any Then
                        Dim lDataTransferObjects = InstanceAPI.BusinessObjectFactory.Belmebex.SpecificationInfoCards.GetLazy(InternalDTO.ID, InternalDTO.Version).ToList()
                        InternalDTO.InfoCards = lDataTransferObjects
                        InitialInternalDTO.InfoCards = GetDeepCopy(lDataTransferObjects)
                    End If
                    mInfoCards = Utilities.WrapperConverter.GetInfoCards(Of EF.RndvSpIc, EF.RndvSpIcAu, EF.RndvSpIi)(InternalDTO.InfoCards, API, Me)
                End If
                Return mInfoCards
            End Get
        End Property

        ''' <summary>
        '''     Resets the internal list of infocards. Used to force fresh retrieval of the InfoCards
        ''' </summary>
        Public Sub ResetInfoCardsGroupCache()
            ' Same rule as for attributes: clear the wrappers and the DTO list together so the
            ' next read fetches fresh data.
            mInfoCards = Nothing
            InternalDTO.InfoCards = Nothing
        End Sub

#End Region


#Region "EF.RndvSp"

        ''' <summary>
        '''     Access Right
        ''' </summary>
        Public ReadOnly Property AccessRight As Common.Enums.AccessRight Implements ISpecification.AccessRight
            Get
                Return InternalDTO.AccessRight
            End Get
        End Property

        ''' <summary>
        '''     Access Rights
        ''' </summary>
        Public ReadOnly Property AccessRights As IReadOnlyCollection(Of IAccessRight) Implements ISpecification.AccessRights
            Get
                If mAccessRights Is Nothing Then
                    ' Same lazy load as attributes: an empty or missing list is fetched by ID and
                    ' version, and the baseline gets a deep copy. There is no count check here, so
                    ' cached access rights are not rebuilt when tracked rows change.
                    If (InternalDTO.AccessRights Is Nothing OrElse (Not InternalDTO.AccessRights.Any)) Then
                        Dim lDTO As List(Of AccessRightDTO) = InstanceAPI.BusinessObjectFactory _
                            .Belmebex _
                            .SpecificationAccessRights.GetHeaders(InternalDTO.ID, InternalDTO.Version).ToList()

                        InternalDTO.AccessRights = lDTO
                        InitialInternalDTO.AccessRights = GetDeepCopy(lDTO)
                    End If

                    ' The wrappers are built from InternalDTO.AccessRights after any fetch, so the
                    ' cache and the DTO list stay in step.
                    mAccessRights = WrapperConverter.GetAccessRights(InternalDTO.AccessRights, Me.API, Me)

                End If
                Return mAccessRights
            End Get
        End Property

        ''' <summary>
        ''' Allow to modify
        ''' </summary>
        Public ReadOnly Property AllowModify As AllowModify Implements Global.RnD.Model.Interfaces.ICustomizationObjectWithLifeCycle.AllowModify
            Get
                Return InternalDTO.StatusAllowModify
            End Get
        End Property

        ''' <summary>
        '''     Created By User ID
        ''' </summary>
        Public ReadOnly Property CreatedBy As Decimal Implements ISpecification.CreatedBy
            Get
                Return InternalDTO.CreatedBy
            End Get
        End Property

        ''' <summary>
        '''     Created By UserName
        ''' </summary>
        Public ReadOnly Property CreatedByUsername As String Implements ISpecification.CreatedByUsername
            Get
                Return InternalDTO.CreatedByUserName
            End Get
        End Property

        ''' <summary>
        '''     Created On Date
        ''' </summary>
        Public ReadOnly Property CreatedOn As DateTimeOffset? Implements ISpecification.CreatedOn
            Get
                Return InternalDTO.CreatedOn
            End Get
        End Property


        ''' <summary>
        '''     Specification Description
        ''' </summary>
        Public Property Description As String Implements Global.RnD.Model.ISpecification.Description
            Get
                Return InternalDTO.Description
            End Get
            Set
                ' String.Compare is case-sensitive and culture-aware, and it treats Nothing as
                ' different from an empty string, so changing Nothing to "" raises a notification.
                ' Equal text does not.
                If (String.Compare(value, Description) <> 0) Then
                    InternalDTO.Description = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        ''' <summary>
        '''     Effective from date
        ''' </summary>
        Public ReadOnly Property EffectiveFrom As DateTimeOffset? Implements _
            ISpecification.EffectiveFrom
            Get
                Return InternalDTO.EffectiveFrom
            End Get
        End Property

        ''' <summary>
        '''     Effective till date
        ''' </summary>
        Public Property EffectiveTill As DateTimeOffset? Implements _
            ISpecification.EffectiveTill
            Get
                Return InternalDTO.EffectiveTill
            End Get
            Set
                ' Equals on DateTimeOffset compares the instant, not the offset, so 10:00 +01:00
                ' replacing 09:00 +00:00 counts as no change: the stored offset is kept and no
                ' notification is raised. Two Nothing values are also equal.
                If (Not Equals(value, EffectiveTill)) Then
                    InternalDTO.EffectiveTill = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        ''' <summary>
        '''     Frame ID
        ''' </summary>
        Public ReadOnly Property FrameId As Decimal Implements ISpecification.FrameId
            Get
                Return InternalDTO.FrameId
            End Get
        End Property

        ''' <summary>
        '''     Frame short description
        ''' </summary>
        Public ReadOnly Property FrameShortDescription As String Implements ISpecification.FrameShortDescription
            Get
                Return InternalDTO.FrameShortDescription
            End Get
        End Property

        ''' <summary>
        '''     Frame version
        ''' </summary>
        Public ReadOnly Property FrameVersion As Decimal Implements ISpecification.FrameVersion
            Get
                Return InternalDTO.FrameVersion
            End Get
        End Property

        ''' <summary>
        '''     Specification ID
        ''' </summary>
        Public ReadOnly Property ID As Decimal? Implements ISpecification.ID
            Get
                Return InternalDTO.ID
            End Get
        End Property

        ''' <summary>
        '''     Is active
        ''' </summary>
        Public ReadOnly Property IsActive As NullableBool Implements ISpecification.IsActive
            Get
                Return InternalDTO.Active
            End Get
        End Property

        ''' <summary>
        '''     Life Cycle Id
        ''' </summary>
        Public ReadOnly Property LifeCycle As Decimal? Implements ISpecification.LifeCycle
            Get
                Return InternalDTO.LifeCycle
            End Get
        End Property

        ''' <summary>
        '''     Life Cycle Description
        ''' </summary>
        Public ReadOnly Property LifeCycleDescription As String Implements ISpecification.LifeCycleDescription
            Get
                Return InternalDTO.LifeCycleDescription
            End Get
        End Property

        ''' <summary>
        '''     Life Cycle Version
        ''' </summary>
        Public ReadOnly Property LifeCycleVersion As Decimal? Implements ISpecification.LifeCycleVersion
            Get
                Return InternalDTO.LifeCycleVersion
            End Get
        End Property


        Public ReadOnly Property Material As IMaterial Implements Global.RnD.Model.ISpecification.Material
            Get
                If mMaterial Is Nothing Then
                    ' Material is fetched by specification ID only, without the version, unlike
                    ' attributes and access rights.
                    If InternalDTO.Material Is Nothing Then
                        Dim lDTO As MaterialDTO = Me.InstanceAPI.BusinessObjectFactory _
                                                    .Belmebex _
                                                    .SpecificationMaterial.GetHeaders(Me.InternalDTO.ID)


                        Me.InternalDTO.Material = lDTO
                        ' An existing nonzero MaterialId is kept even if it differs from the
                        ' fetched material's ID. Only zero is filled in, and that needs the
                        ' fetched DTO to carry an ID, since ID.Value throws otherwise.
                        If InternalDTO.MaterialId = 0 Then
                            InternalDTO.MaterialId = lDTO.ID.Value
                        End If
                        ' A deep copy keeps the change-tracking baseline independent of edits made
                        ' through InternalDTO.Material.
                        Me.InitialInternalDTO.Material = GetDeepCopy(lDTO)
                    End If

                    ' The wrapper is built once and reused on later reads.
                    mMaterial = Utilities.WrapperConverter.GetMaterial(InternalDTO.Material, Me.API)
                End If
                Return mMaterial
            End Get
        End Property

        ''' <summary>
        '''     Specification value
        ''' </summary>
        Public ReadOnly Property SpecificationValue As String Implements ISpecification.SpecificationValue
            Get
                Return InternalDTO.SpecificationValue
            End Get
        End Property

#End Region

        '/ This portion of the code in the class is automatically generated. Do not modify it //  [29 Cus Prop FromSpecification][PK][ID]

#Region "Mapped code, generated 10:00:58 . Do not modify it manually"

        '<< Advanced key

        '/ This portion of the code in the class is automatically generated. Do not modify it //  [30 Adv.key FromSpecification Context][Context][decimal]

        ''' <summary>
        ''' Context
        ''' </summary>
        Public ReadOnly Property Context As Decimal Implements ISpecification.Context
            Get
                Return InternalDTO.Context
            End Get
        End Property

        '/ This portion of the code in the class is automatically generated. Do not modify it //  [29 Cus Prop FromSpecification][LastStatusChange][DateTime?]

        ''' <summary>
        ''' Last status change
        ''' </summary>
        Public ReadOnly Property LastStatusChange As DateTimeOffset? Implements ISpecification.LastStatusChange
            Get
                Return InternalDTO.LastStatusChange
            End Get
        End Property

        '/ This portion of the code in the class is automatically generated. Do not modify it //  [29 Cus Prop FromSpecification][SpType][decimal]

        ''' <summary>
        ''' SP type
        ''' </summary>
        Public ReadOnly Property SpType As Decimal Implements Global.RnD.Model.ISpecification.SpType
            Get
                Return InternalDTO.SP_Type
            End Get
        End Property

        '/ This portion of the code in the class is automatically generated. Do not modify it //  [29 Cus Prop FromSpecification][SpTypeShortDsecription][string]

        ''' <summary>
        ''' SP type short description
        ''' </summary>
        Public ReadOnly Property SpTypeShortDsecription As String Implements Global.RnD.Model.ISpecification.SpTypeShortDsecription
            Get
                Return InternalDTO.TemplateShortDescription
            End Get
        End Property

        '/ This portion of the code in the class is automatically generated. Do not modify it //  [29 Cus Prop FromSpecification][Status][decimal?]

        Public ReadOnly Property Status As Decimal? Implements ISpecification.Status
            Get
                Return InternalDTO.Status
            End Get
        End Property

        '/ This portion of the code in the class is automatically generated. Do not modify it //  [29 Cus Prop FromSpecification][StatusDescription][string]

        Public ReadOnly Property StatusDescription As String Implements ISpecification.StatusDescription
            Get
                Return InternalDTO.StatusDescription
            End Get
        End Property

        '/ This portion of the code in the class is automatically generated. Do not modify it //  [29 Cus Prop FromSpecification][Version][decimal?]

        Public ReadOnly Property Version As Decimal? Implements ISpecification.Version
            Get
                Return InternalDTO.Version
            End Get
        End Property

        '>> Advanced key

        '/ This portion of the code in the class is automatically generated. Do not modify it //  [30 Adv.key FromSpecification ContextKey1][ContextKey1][string]

        ''' <summary>
        ''' Context key 1
        ''' </summary>
        Public ReadOnly Property ContextKey1 As String Implements ISpecification.ContextKey1
            Get
                Return InternalDTO.ContextKey1
            End Get
        End Property

        '/ This portion of the code in the class is automatically generated. Do not modify it //  [30 Adv.key FromSpecification ContextKey2][ContextKey2][string]

        ''' <summary>
        ''' Context key 2
        ''' </summary>
        Public ReadOnly Property ContextKey2 As String Implements ISpecification.ContextKey2
            Get
                Return InternalDTO.ContextKey2
            End Get
        End Property

        '/ This portion of the code in the class is automatically generated. Do not modify it //  [30 Adv.key FromSpecification ContextKey3][ContextKey3][string]

        ''' <summary>
        ''' Context key 3
        ''' </summary>
        Public ReadOnly Property ContextKey3 As String Implements ISpecification.ContextKey3
            Get
                Return InternalDTO.ContextKey3
            End Get
        End Property

        '/ This portion of the code in the class is automatically generated. Do not modify it //  [30 Adv.key FromSpecification ContextKey4][ContextKey4][string]

        ''' <summary>
        ''' Context key 4
        ''' </summary>
        Public ReadOnly Property ContextKey4 As String Implements ISpecification.ContextKey4
            Get
                Return InternalDTO.ContextKey4
            End Get
        End Property

        '/ This portion of the code in the class is automatically generated. Do not modify it //  [30 Adv.key FromSpecification ContextKey5][ContextKey5][string]

        ''' <summary>
        ''' Context key 5
        ''' </summary>
        Public ReadOnly Property ContextKey5 As String Implements ISpecification.ContextKey5
            Get
                Return InternalDTO.ContextKey5
            End Get
        End Property

        '/ This portion of the code in the class is automatically generated. Do not modify it //  [29 Cus Prop FromSpecification][MaterialId][decimal]

        ''' <summary>
        ''' Material ID
        ''' </summary>
        Public ReadOnly Property MaterialId As Decimal Implements Global.RnD.Model.ISpecification.MaterialId
            Get
                Return InternalDTO.MaterialId
            End Get
        End Property

#End Region

        '>> This portion of the code in the class is automatically generated. Do not modify it //  [29 Cus Prop FromSpecification][PK][ID]

    End Class

End Namespace
