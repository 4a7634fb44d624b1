' Supplies the specification-specific steps of info card handling on top of InfoCardBase: it looks
' up node numbers, validates stubs, finds newly added cards, authorizes, and creates or updates
' RndvSpIc entities in the session's Entity Framework context. Adding and updating both change
' tracked entities in Session.Context and record an event through InsertEvent. Each returns a full
' DTO built by InfoCardAssembler and filled with access rights. A lazily created
' SpecificationInfoCardAccessRights bound to the same session supplies those rights.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Belmebex.EF.InternalDTO
Imports RnD.Belmebex.EF.ModelAssemblers
Imports RnD.Belmebex.EF.ParameterSpecSet
Imports RnD.Common
Imports RnD.Common.Utilities
Imports System.Linq.Expressions
Imports System.Data.Entity
Imports RnD.Common.Interfaces
Imports RnD.Belmebex.EF.Specification
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Exceptions
Imports RnD.BusinessLayer.Interfaces.Belmebex.Body

Namespace Specification
Partial Public Class SpecificationInfoCards
	Inherits InfoCardBase
	Implements BusinessLayer.Interfaces.Belmebex.Specifications.ISpecificationInfoCards


#Region "Member"

    Private _mBom As BillOfMaterial = Nothing
    Private _mPpsg As SpecificationPPSG = Nothing
	Private _mSpecificationAssembler As SpecificationAssembler = Nothing
    Private _mInfofieldPpsg As InfoFieldParameterSpecSet = Nothing
	Private _mBillOfMaterialAssembler As BillOfMaterialAssembler = Nothing
	Private _mInfoCardAssembler As SpecificationInfoCardAssembler = Nothing
	Private _mSpecificationInfoFields As SpecificationInfoField = Nothing
	Private _mSpecificationInfoFieldAssembler As SpecificationInfoFieldAssembler = Nothing
	Private _mParameterSpecSetAssembler As ParameterSpecSetAssembler = Nothing
	Private _mSpecificationInfoField As SpecificationInfoField = Nothing
	''' <summary>
	''' Stays Nothing until the AccessRights property first reads it, then holds the single instance
	''' built with this object's session.
	''' </summary>
	Private _mSPecificationInfoCardAccesRights As SpecificationInfoCardAccessRights
	Private _mSpecificationInfoCardAttributes As SpecificationInfoCardAttributes = Nothing
	Private _mTimeZone As Timezone.TimeZone
	Private _mHistory As History.History
	Private _mSpecificationSpreadSheetInfoField As SpecificationSpreadSheetInfoField = Nothing

    ''' <summary>
    ''' Computed once per type from a lambda that selects VALUE on IHasLocalizableValue and shared
    ''' by every instance; the next property does the same for STRING_VAL on RndvLu.
    ''' </summary>
    Protected Shared Property GeneralMainValuePropertyName As String = Common.Utils.GetPropertyName(Of IHasLocalizableValue, String)(Function(y) y.VALUE)
    Protected Shared Property LookUpMainValuePropertyName As String = Common.Utils.GetPropertyName(Of RndvLu, String)(Function(y) y.STRING_VAL)

	Private _mAttributeAssembler As SpecificationInfoCardAttributeAssembler = Nothing

#End Region

#Region "New"
    ''' <summary>
    ''' The session passed to the base class supplies the context and authorizer used by the
    ''' overrides below.
    ''' </summary>
    Sub New(aSession As BusinessLayer.EF.Interfaces.ISession(Of RnD.Model.EF.RnDConnection))
        MyBase.New(aSession)
    End Sub
#End Region

#Region "Init"



    ''' <summary>
    ''' Combines node numbers for the stub's parent specification version from two sources. One is
    ''' the rows already stored, read through RndvSpIcPk and materialized by ToList. The other is
    ''' cards held only in the local cache of RndvSpIc, which can change between calls. Union then
    ''' runs in memory and drops duplicates, so stored nodes 1 and 2 plus local nodes 2 and 3 give
    ''' 1, 2, 3. Filtering uses only ParentId and ParentVersion, not the card ID.
    ''' </summary>
    Protected Overrides Function GetExistingNodeNumbersFromDb(aStub As InfoCardStub) As IEnumerable(Of Decimal)
        'get actual values from SpecificationInfoCardNumbers and the filtered values from local storage.
        'the values from local storage are changing so we need the complete list of values from local storage
        Return (From lIc In Session.Context.RndvSpIcPk Where lIc.SP = aStub.ParentId And lIc.SP_VERSION = aStub.ParentVersion).
            Select(Function(lIc) lIc.ICNODE).
            ToList.
            Union(
                (From lIc In Session.Context.RndvSpIc.Local Where lIc.SP = aStub.ParentId AndAlso lIc.SP_VERSION = aStub.ParentVersion AndAlso lIc.SP = aStub.ParentId).
                    Select(Function(lIc) lIc.ICNODE).
                    Distinct()
            )

    End Function

	''' <summary>
	''' Empty body, so a node number change updates no related entities for this card type.
	''' </summary>
	Protected Overrides Sub UpdateRelatedEntities(aStub As IHasNodeNumber, lNewNodeNr As Decimal)

	End Sub

    ''' <summary>
    ''' Only info fields whose DisplayType is SpreadSheet get a spreadsheet; the negated inequality
    ''' amounts to an equality test.
    ''' </summary>
    Protected Overrides Sub TrySetSpreadSheet(aInfoField As InfoFieldDTO)
        If Not (aInfoField.DisplayType <> DisplayType.SpreadSheet) Then
            ' Each key part is read through .Value, so parent, version, card and both node numbers
            ' must all be set before this lookup.
            Dim lSpreadSheetInfoField = Session.Context.RndvSpIi.FindFast(Session.Context, aInfoField.ParentId.Value, aInfoField.ParentVersion.Value, aInfoField.InfoCard.Value, aInfoField.InfoCardNodeNumber.Value, aInfoField.InfoFieldNodeNumber.Value)
            ' When no spreadsheet row matches, SpreadSheet is left as it was.
            If lSpreadSheetInfoField IsNot Nothing Then
                aInfoField.SpreadSheet = SpreadSheetInfoField.GetSpreadSheet(lSpreadSheetInfoField)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rejects stubs whose protection or hidden flag is still Undefined; protection is checked
    ''' first, so a stub with both undefined reports ErrorInvalidProtected.
    ''' </summary>
    Protected Overrides Sub ValidateValues(aInfoCardStub As InfoCardStub)
        If aInfoCardStub.IsProtected = ThreeState.Undefined Then
            Throw New BusinessException(Exceptions.BusinessError.ErrorInvalidProtected)
        End If

        If aInfoCardStub.IsHidden = ThreeState.Undefined Then
            Throw New BusinessException(Exceptions.BusinessError.ErrorInvalidHiddenProperty)
        End If
    End Sub
#End Region

#Region "Save logic"

    ''' <summary>
    ''' Picks the stubs that belong to cards new in this unit of work and pairs each with its
    ''' entity. A stub with NodeNumber 0 has no node yet and is paired with a freshly created
    ''' RndvWsIc. A stub with a node number counts only if its RndvSpIc is found and tracked as
    ''' Added, so cards already stored are left out.
    ''' </summary>
    Protected Overrides Function GetNewlyAddedInstances(aStubs As IEnumerable(Of InfoCardStub)) As List(Of StubEntityPair(Of IHasNodeNumber))

        Dim logList = New List(Of StubEntityPair(Of IHasNodeNumber))()

        For Each stub As InfoCardStub In aStubs
            If stub.NodeNumber = 0 Then
                logList.Add(New StubEntityPair(Of IHasNodeNumber)() With {
                            .Stub = stub,
                            .Entity = New RndvWsIc()
                        })
            Else
                ' The key order is ParentId, ParentVersion, ID, InfoCardNode, matching the key of RndvSpIc.
                Dim entity = Session.Context.RndvSpIc. _
                        Find(stub.ParentId, stub.ParentVersion, stub.ID, stub.NodeNumber)
                ' Find may return Nothing; such stubs are not listed, and neither are stubs whose
                ' entity is Unchanged or Modified.
                If entity IsNot Nothing AndAlso Session.Context.Entry(entity).State = EntityState.Added Then
                    logList.Add(New StubEntityPair(Of IHasNodeNumber)() With {
                        .Stub = stub,
                        .Entity = entity
                    })
                End If
            End If
        Next

        Return logList

    End Function
#End Region

#Region "Authorization"
    ''' <summary>
    ''' Authorization is delegated to the session's authorizer, with aGetFromParent passed through
    ''' unchanged.
    ''' </summary>
    Protected Overrides Function GetAuthorization(aStubToAuthorize As InfoCardStub, Optional aGetFromParent As Boolean = False) As Authorization.ObjectAuthorization
        Return Session.Authorizer.GetSpecificationInfoCardAuthorization(aStubToAuthorize, aGetFromParent)
    End Function

#End Region

#Region "Update"
    ''' <summary>
    ''' Loads the stored card by its four-part key and copies only the description, title, window
    ''' size, protection, hidden, history and image fields onto it. Key, lifecycle and info profile
    ''' fields stay as stored. The changed entity is mapped to a full DTO, whose access rights are
    ''' read for the same key, and an InfoCardUpdated event carrying IP_VERSION is inserted.
    ''' </summary>
    Protected Overrides Function UpdateEntity(aStubToUpdate As InfoCardStub) As InfoCardFullDTO
        Dim lEntity = Session.Context.RndvSpIc.FindFast(Session.Context, aStubToUpdate.ParentId, aStubToUpdate.ParentVersion, aStubToUpdate.ID, aStubToUpdate.NodeNumber)

        If lEntity Is Nothing Then
            Throw New BusinessException(BusinessError.ObjectNotFoundEventLogging)
        End If

        lEntity.DESCRIPTION = aStubToUpdate.Description
        lEntity.DSP_TITLE = aStubToUpdate.DisplayTitle
        lEntity.WINSIZE_X = aStubToUpdate.WinSizeX
        lEntity.WINSIZE_Y = aStubToUpdate.WinSizeY

        lEntity.IS_PROTECTED = aStubToUpdate.IsProtected
        lEntity.HIDDEN = aStubToUpdate.IsHidden

        lEntity.LOG_HS = aStubToUpdate.LogHistory

        lEntity.IMG_LINK = aStubToUpdate.ImageLink

        ' These two values are set on every update regardless of the stub, replacing whatever the
        ' stored card held.
        lEntity.ALLOW_MODIFY = AllowModify.Yes
        lEntity.WHAT = What.ObjectCoordinatorLink.GetDescription

        Dim lResult = InfoCardAssembler.MapToFull(lEntity)

        lResult.AccessRights = AccessRights.GetHeaders(lEntity.SP, lEntity.SP_VERSION, lEntity.IC, lEntity.ICNODE)
        InsertEvent(lEntity, EventType.InfoCardUpdated, New CustomKeyValuePair(Of String, Object)("IP_VERSION", lEntity.IP_VERSION))

		Return lResult
    End Function

    ''' <summary>
    ''' Builds a new card record from the stub, adds it to RndvSpIc and inserts a
    ''' SpecificationInfoCardCreated event with its IP_VERSION. The node number is taken from the
    ''' stub as given. Because the card is new, the DTO gets Write access and default access rights
    ''' instead of rights read for an existing key.
    ''' </summary>
    Protected Overrides Function AddEntity(aStubToAdd As InfoCardStub) As InfoCardFullDTO
        Dim lEntity = New SpecificationInfoCardRecord()

        lEntity.IC_SHORT_DESC = aStubToAdd.ShortDescription
        lEntity.SP = aStubToAdd.ParentId
        lEntity.SP_VALUE = aStubToAdd.ParentShortDescription
        lEntity.SP_VERSION = aStubToAdd.ParentVersion
        lEntity.SP_VALUE = aStubToAdd.ParentShortDescription
        lEntity.IC = aStubToAdd.ID
        lEntity.ICNODE = aStubToAdd.NodeNumber
        lEntity.IP_VERSION = aStubToAdd.InfoProfileVersion
        lEntity.DESCRIPTION = aStubToAdd.Description
        lEntity.IC_SHORT_DESC = aStubToAdd.ShortDescription
        lEntity.WINSIZE_X = aStubToAdd.WinSizeX
        lEntity.WINSIZE_Y = aStubToAdd.WinSizeY
        lEntity.IS_PROTECTED = aStubToAdd.IsProtected
        lEntity.HIDDEN = aStubToAdd.IsHidden
        lEntity.LOG_HS = aStubToAdd.LogHistory
        ' Fixed value on every new card; UpdateEntity never changes it.
        lEntity.SS = CType(1000000, Decimal)
        ' ALLOW_MODIFY and WHAT get the same fixed values as in UpdateEntity, and ACTIVE starts as
        ' Undefined.
        lEntity.ALLOW_MODIFY = AllowModify.Yes
        lEntity.ACTIVE = NullableBool.Undefined
        lEntity.LC = aStubToAdd.Lifecycle
        lEntity.LC_VERSION = aStubToAdd.LifeCycleVersion
        lEntity.IMG_LINK = aStubToAdd.ImageLink
        lEntity.WHAT = What.ObjectCoordinatorLink.GetDescription
        lEntity.DSP_TITLE = aStubToAdd.DisplayTitle
        lEntity.FREQ_TP = aStubToAdd.FrequencyType
        lEntity.OverridableParentView = aStubToAdd.OverridableParentView
        ' Adding to the set puts the record in the Added state, which GetNewlyAddedInstances
        ' checks for when it finds the card by key.
        Session.Context.RndvSpIc.Add(lEntity)
        InsertEvent(lEntity, EventType.SpecificationInfoCardCreated, New CustomKeyValuePair(Of String, Object)("IP_VERSION", lEntity.IP_VERSION))

        Dim lResult = New InfoCardFullDTO
        lResult = InfoCardAssembler.MapToFull(lEntity)

        lResult.AccessRight = AccessRight.Write
        lResult.AccessRights = AccessRights.GetDefaultAccessRights

		Return lResult
    End Function

    Protected Overrides Function GetEntity(aStubToGet As InfoCardStub) As InfoCardFullDTO
        Throw New NotImplementedException()
    End Function

	''' <summary>
	''' Delegates to InitSpecificationInfoDetails, passing Nothing and True as its last two
	''' arguments.
	''' </summary>
	Friend Overrides Function InitializeDetails(aInitializer As InitializerStub, aModifyFlag As ModifyFlag, Optional aContext As List(Of ContextKeyDTO) = Nothing) As ICollection(Of InfoCardStub)
		Return InitSpecificationInfoDetails(aInitializer, aModifyFlag, Nothing, True)
	End Function

#End Region

#Region "Accessors"
	''' <summary>
	''' The base class reaches info fields through this hook, which returns the
	''' SpecificationInfoField property.
	''' </summary>
	Protected Overrides ReadOnly Property InfoFields As InfoFieldBase
		Get
			Return Me.SpecificationInfoField
		End Get
	End Property

	''' <summary>
	''' Created on first read and reused afterwards, so every update made through this object shares
	''' one access-rights helper and session.
	''' </summary>
	Protected ReadOnly Property AccessRights As SpecificationInfoCardAccessRights
		Get
			If _mSPecificationInfoCardAccesRights Is Nothing Then
				_mSPecificationInfoCardAccesRights = New SpecificationInfoCardAccessRights(Session)
			End If
			Return _mSPecificationInfoCardAccesRights
		End Get
	End Property
#End Region


End Class
End Namespace
