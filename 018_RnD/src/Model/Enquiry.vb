' Wraps an enquiry DTO as a read-only customization object whose header properties read straight
' from the internal DTO. Info cards are loaded lazily on first access. When the DTO carries none,
' they are fetched by the enquiry ID and stored on both the current and the initial DTO. They are
' then converted once into wrapper objects and cached. PropagateAPI later re-points only those
' cached wrappers at a new API instance. CommitChanges does nothing, so this class writes nothing
' back.
Imports RnD.API
Imports RnD.Customizations.Interfaces
Imports RnD.Model.EF
Imports RnD.Utilities
Imports RnD.BusinessLayer.Interfaces.SCC.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.ModelBase
Imports RnD.Common.Enums
Imports RnD.Services.Logging

Namespace Model
    ''' <summary>
    '''  @ModelCode
    '''     <Autogenerate>
    '''         <DTO>EnquiryFullDTO</DTO>
    '''         <DBObject>RndvEn</DBObject>
    '''      </Autogenerate>
    ''' </summary>
    Public Class Enquiry
        Inherits CustomizationObject(Of EnquiryFullDTO, RndvEn)
        Implements IEnquiry

        Public Sub New(ByVal aEnquiryFullDTO As EnquiryFullDTO, ByVal aApi As IAPI)
            MyBase.New(aEnquiryFullDTO, aApi)
        End Sub

        ''' <summary>
        ''' Cache of wrapped info cards; Nothing means the wrappers have not been built yet. Once
        ''' set, it is never rebuilt, even if InternalDTO.InfoCards is replaced later.
        ''' </summary>
        Private mInfoCards As IReadOnlyCollection(Of IInfoCard) = Nothing

        Public ReadOnly Property AllowModify As AllowModify Implements IEnquiry.AllowModify
            Get
                ' Reads the status-derived flag rather than a plain AllowModify field; the
                ' Scheduler model reads InternalDTO.AllowModify directly.
                Return InternalDTO.StatusAllowModify   ' Must use the Computed property calling in the function in the <see cref="LifecycleEngine"/>
            End Get
        End Property

        '''<inheritdoc/>
        Public Property DataLayerSyncronizationEnabled As Boolean = True Implements IEnquiry.DataLayerSyncronizationEnabled

        ''' @copydocEx RnD.BusinessLayer.Interfaces.SCC.Model.EnquiryHeaderDTO.ID
        Public ReadOnly Property ID As Decimal? Implements IEnquiry.ID
            Get
                ' Nullable; the same value is the key passed to the info card query in InfoCards.
                Return InternalDTO.ID
            End Get
        End Property
        ''' <summary>
        '''  Info Card collection. Each InfoCard refers to a LifeCycle of type InfoCard
        ''' </summary>
        ''' 
        ''' @ModelCode
        '''     <Autogenerate>
        '''         <DTO>InfoCardFullDTO</DTO>
        '''         <DbObject>RndvEnIc</DbObject>
        '''         <CustModel>Enquiry</CustModel>
        '''     </Autogenerate>
        Public ReadOnly Property InfoCards As IReadOnlyCollection(Of IInfoCard) Implements IEnquiry.InfoCards
            Get
                'Empty collection
                If mInfoCards Is Nothing Then
                    ' Treats Nothing and an empty list alike, so a DTO delivered with zero info
                    ' cards still triggers one fetch. The fetch runs only while mInfoCards is
                    ' Nothing, so at most once per conversion.
                    If InternalDTO.InfoCards Is Nothing OrElse Not InternalDTO.InfoCards.Any Then
                        ' ToList materializes the query so the same list instance is assigned to
                        ' the DTO, and a deep copy of it is taken for the initial DTO.
                        Dim lInfoCards As List(Of InfoCardFullDTO) = InstanceAPI.BusinessObjectFactory.SCC.EnquiryInfoCards.GetAll(InternalDTO.ID).ToList
                        'Add the @InfoCards to the Internal DTO so it won't issue a new Query in the next Request
                        InternalDTO.InfoCards = lInfoCards
                        'Initialize so it is considered in HasChanges()
                        InitialInternalDTO.InfoCards = GetDeepCopy(lInfoCards)
                    End If
                    'Convert
                    mInfoCards = WrapperConverter.GetInfoCards(Of RndvEnIc, RndvEnIcAu, RndvEnIi)(InternalDTO.InfoCards, API, Me)
                End If
                ' Later reads return the same cached collection without querying or converting
                ' again.
                Return Me.mInfoCards
            End Get
        End Property

        ''' @copydocEx RnD.BusinessLayer.Interfaces.SCC.Model.EnquiryHeaderDTO.IsActive
        Public ReadOnly Property IsActive As NullableBool Implements IEnquiry.IsActive
            Get
                Return InternalDTO.Active
            End Get
        End Property

        ''' @copydocEx RnD.BusinessLayer.Interfaces.SCC.Model.EnquiryHeaderDTO.LifeCycleID
        Public ReadOnly Property LifeCycle As Decimal? Implements IEnquiry.LifeCycle
            Get
                Return InternalDTO.LifeCycle
            End Get
        End Property

        ''' @copydocEx RnD.BusinessLayer.Interfaces.SCC.Model.EnquiryHeaderDTO.LifecycleVersion
        Public ReadOnly Property LifeCycleVersion As Decimal? Implements IEnquiry.LifeCycleVersion
            Get
                Return InternalDTO.LifecycleVersion
            End Get
        End Property

        ''' @copydocEx RnD.BusinessLayer.Interfaces.SCC.Model.EnquiryHeaderDTO.Status
        Public ReadOnly Property Status As Decimal? Implements IEnquiry.Status
            Get
                Return InternalDTO.Status
            End Get
        End Property

        ''' <summary>
        ''' Only wrappers already built are updated; if InfoCards was never read, there is nothing
        ''' to update. A later build converts with the API current at that time.
        ''' </summary>
        Protected Overrides Sub PropagateAPI(aApi As IAPI)
            If Not mInfoCards Is Nothing Then
                For Each InfoCard As ICustomizationObject In mInfoCards
                    InfoCard.SetAPIInstance(aApi)
                Next
            End If
        End Sub

        ''' <summary>
        ''' No-op: neither header fields nor info cards are persisted from here.
        ''' </summary>
        Friend Overrides Sub CommitChanges()
            Return
        End Sub

    End Class

End Namespace
