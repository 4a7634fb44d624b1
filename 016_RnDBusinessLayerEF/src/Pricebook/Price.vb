Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.ModelAssemblers
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Pricebook
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Pricebook

    ''' <summary>
    ''' One price (RndvPc) of a priceable object: reading it with its details (RndvPcDetails, the
    ''' quantity ladder), attributes and descriptions, creating and saving it. A price names its
    ''' object by the entity's class name (OBJECT_TYPE, as GetPriceDropdownInfo lists them) and
    ''' the object's UNIQUE_ID (MA for materials, ID for price groups).
    ''' </summary>
    Public Class Price
        Inherits Base.BusinessObject
        Implements IPrice

        ''' <summary>
        ''' Created lazily by the PriceAssembler property. It supplies the RndvPc_HeaderDto and
        ''' RndvPc_FullDto projections used by GetHeader and GetFull.
        ''' </summary>
        Private mPriceAssembler As PriceAssembler
        ''' <summary>
        ''' Created lazily by the PriceAttributes property with this object's session. GetFull reads
        ''' attributes through it and UpdatePrice saves them through it.
        ''' </summary>
        Private mPriceAttributes As PriceAttributes

        ''' <summary>
        ''' Friend, so prices are only built inside this assembly, on a session that already exists.
        ''' </summary>
        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

#Region "Helpers"

        Private ReadOnly Property PriceAssembler As PriceAssembler
            Get
                ' The assembler is built once on first use and reused by every later read in this
                ' object.
                If mPriceAssembler Is Nothing Then mPriceAssembler = New PriceAssembler
                Return mPriceAssembler
            End Get
        End Property

        Private ReadOnly Property PriceAttributes As PriceAttributes
            Get
                ' Unlike the assembler, this one is given the session, so attribute reads and
                ' writes use the same context as the price itself.
                If mPriceAttributes Is Nothing Then mPriceAttributes = New PriceAttributes(Session)
                Return mPriceAttributes
            End Get
        End Property

        Private ReadOnly Property TimeZone As Timezone.TimeZone
            Get
                ' Used by CreatePrice to stamp EffectiveFrom with the client's current time.
                If mTimeZone Is Nothing Then mTimeZone = New Timezone.TimeZone(Session)
                Return mTimeZone
            End Get
        End Property

#End Region

#Region "IPrice"

        ''' <summary>The price's columns with the descriptions filled in; a missing price raises PriceNotFound.</summary>
        Public Function GetHeader(ByVal aPriceId As Decimal) As PriceHeaderDTO Implements IPrice.GetHeader
            ' The projection runs inside the query, so only the header columns are read. The
            ' descriptions filled in below need further lookups by object type and ID.
            Dim lPrice As PriceHeaderDTO = Session.Context.RndvPc.Where(Function(x) x.PC = aPriceId).Select(PriceAssembler.RndvPc_HeaderDto).FirstOrDefault()
            If lPrice Is Nothing Then
                ' The translated message is a format string whose {0} receives the requested ID.
                Throw New BusinessException(String.Format(GetTranslatedException("PriceNotFound"), aPriceId))
            End If
            ' Each of the three fill steps reads fields set by the projection and writes different
            ' fields, so their order does not change the result.
            PopulatePriceableDescription(lPrice)
            FillContextDescriptions(lPrice)
            MapObjectTypes(lPrice)
            Return lPrice
        End Function

        ''' <summary>
        ''' The header with the price details and attributes. Prices are not versioned, so
        ''' aGetForCreatingNewVersion does not change what is returned.
        ''' </summary>
        Public Function GetFull(ByVal aPriceId As Decimal, ByVal aGetForCreatingNewVersion As Boolean) As PriceFullDTO Implements IPrice.GetFull
            Dim lPrice As PriceFullDTO = Session.Context.RndvPc.Where(Function(x) x.PC = aPriceId).Select(PriceAssembler.RndvPc_FullDto).FirstOrDefault()
            If lPrice Is Nothing Then
                Throw New BusinessException(String.Format(GetTranslatedException("PriceNotFound"), aPriceId))
            End If
            PopulatePriceableDescription(lPrice)
            FillContextDescriptions(lPrice)
            MapObjectTypes(lPrice)
            ' Details are read by the price's own ID and arrive ordered by SEQ.
            lPrice.PriceDetails = GetPriceDetails(lPrice.ID)
            ' ToList materialises the attributes, so the DTO carries a filled list rather than a
            ' query.
            lPrice.Attributes = PriceAttributes.GetHeaders(lPrice.ID).ToList()
            Return lPrice
        End Function

        ''' <summary>
        ''' An unsaved price with a new ID from the RndvPc sequence, effective from now, with empty
        ''' details and attributes; nothing is added to the context.
        ''' </summary>
        Public Function CreatePrice() As PriceFullDTO Implements IPrice.CreatePrice
            ' UpdatePrice later inserts under this ID, because FindFast finds no row for it yet.
            Return New PriceFullDTO With {
                .ID = SequenceGenerator.GetSequence(Of RndvPc)(),
                .EffectiveFrom = TimeZone.ClientTimeZoneNow(),
                .PriceDetails = New List(Of PriceDetailDTO),
                .Attributes = New List(Of AttributeDTO)
            }
        End Function

        ''' <summary>
        ''' Inserts the price when no row has its ID, else writes its changed columns; then adds,
        ''' changes and removes its details by sequence, and saves its attributes.
        ''' </summary>
        Public Sub UpdatePrice(ByVal aNewPrice As PriceFullDTO, ByVal aOldPrice As PriceFullDTO) Implements IPrice.UpdatePrice
            ' With no old price, the header is compared against an empty DTO. No detail counts as
            ' removed, because removals come only from the old list.
            If aOldPrice Is Nothing Then aOldPrice = New PriceFullDTO
            ' .Value throws when the new price has no ID; CreatePrice always sets one.
            Dim lPriceId As Decimal = aNewPrice.ID.Value
            ' Nothing here means no row has this ID, which selects the insert branch below.
            Dim lPrice As RndvPc = Session.Context.RndvPc.FindFast(Session.Context, lPriceId)

            If lPrice Is Nothing Then
                lPrice = New RndvPc With {.PC = lPriceId}
                MapToEntity(aNewPrice, lPrice)
                ' WHAT holds the audit description of the change, and creation and update write
                ' different texts into it.
                lPrice.WHAT = What.PriceCreated.GetDescription()
                Session.Context.RndvPc.AddFast(Session.Context, lPrice)
            ElseIf CompareObjectsUtils.GetObjectComparer(GetType(PriceHeaderDTO)).Compare(CType(aNewPrice, PriceHeaderDTO), CType(aOldPrice, PriceHeaderDTO)).Differences.Any Then
                MapToEntity(aNewPrice, lPrice)
                lPrice.WHAT = What.PriceUpdated.GetDescription()
            End If

            ' Nothing detail lists are passed as empty lists, so a price with no details on either
            ' side changes no detail rows.
            UpdatePriceDetails(lPriceId, If(aNewPrice.PriceDetails, New List(Of PriceDetailDTO)), If(aOldPrice.PriceDetails, New List(Of PriceDetailDTO)))
            ' Attributes are saved last, from the full DTOs, through this session's
            ' PriceAttributes.
            PriceAttributes.UpdateAttributes(aNewPrice, aOldPrice)
        End Sub

        ''' <summary>
        ''' The UNIQUE_ID (MA for a material, ID for a price group) of the object of the given
        ''' class name whose short description (MA_VALUE for a material) matches; the active
        ''' version's when there is one. Nothing when none matches or the type is not priceable.
        ''' </summary>
        Public Function GetPriceableObjectId(ByVal aPriceableObjectType As String, ByVal aPriceableObjectShortDescription As String) As Decimal? Implements IPrice.GetPriceableObjectId
            ' The match is on the entity's class name, the same names stored in OBJECT_TYPE. A
            ' Nothing or unlisted name matches no Case and falls through to Nothing.
            Select Case aPriceableObjectType
                Case GetType(SampleTypeRecord).Name
                    ' Rows that tie on ACTIVE_STR are ordered by the highest VERSION. For example,
                    ' two rows with equal ACTIVE_STR at versions 2 and 5 give version 5's
                    ' UNIQUE_ID.
                    Return Session.Context.RndvSt.Where(Function(x) x.SHORT_DESC = aPriceableObjectShortDescription).OrderByDescending(Function(x) x.ACTIVE_STR).ThenByDescending(Function(x) x.VERSION).Select(Function(x) CType(x.UNIQUE_ID, Decimal?)).FirstOrDefault()
                Case GetType(RequestTemplateRecord).Name
                    Return Session.Context.RndvRt.Where(Function(x) x.SHORT_DESC = aPriceableObjectShortDescription).OrderByDescending(Function(x) x.ACTIVE_STR).ThenByDescending(Function(x) x.VERSION).Select(Function(x) CType(x.UNIQUE_ID, Decimal?)).FirstOrDefault()
                Case GetType(RndvPp).Name
                    Return Session.Context.RndvPp.Where(Function(x) x.SHORT_DESC = aPriceableObjectShortDescription).OrderByDescending(Function(x) x.ACTIVE_STR).ThenByDescending(Function(x) x.VERSION).Select(Function(x) CType(x.UNIQUE_ID, Decimal?)).FirstOrDefault()
                Case GetType(RndvPr).Name
                    Return Session.Context.RndvPr.Where(Function(x) x.SHORT_DESC = aPriceableObjectShortDescription).OrderByDescending(Function(x) x.ACTIVE_STR).ThenByDescending(Function(x) x.VERSION).Select(Function(x) CType(x.UNIQUE_ID, Decimal?)).FirstOrDefault()
                Case GetType(RndvMt).Name
                    Return Session.Context.RndvMt.Where(Function(x) x.SHORT_DESC = aPriceableObjectShortDescription).OrderByDescending(Function(x) x.ACTIVE_STR).ThenByDescending(Function(x) x.VERSION).Select(Function(x) CType(x.UNIQUE_ID, Decimal?)).FirstOrDefault()
                Case GetType(RndvMaterial).Name
                    ' Materials are not ordered, so when several share an MA_VALUE the first row
                    ' the database returns is taken.
                    Return Session.Context.RndvMaterial.Where(Function(x) x.MA_VALUE = aPriceableObjectShortDescription).Select(Function(x) CType(x.MA, Decimal?)).FirstOrDefault()
                Case GetType(RndvPcGo).Name
                    ' Price groups likewise take the first match on SHORT_DESC, with no ordering.
                    Return Session.Context.RndvPcGo.Where(Function(x) x.SHORT_DESC = aPriceableObjectShortDescription).Select(Function(x) CType(x.ID, Decimal?)).FirstOrDefault()
            End Select
            Return Nothing
        End Function

#End Region

#Region "Descriptions and details"

        ''' <summary>
        ''' Fills the priceable object's description and short description, looked up as
        ''' GetPriceableObjectId finds it; they stay unset when the object is gone.
        ''' </summary>
        Friend Sub PopulatePriceableDescription(ByVal aPrice As PriceHeaderDTO)
            ' A price with no object ID keeps both descriptions unset.
            If Not aPrice.PriceableObjectId.HasValue Then Return
            Dim lId As Decimal = aPrice.PriceableObjectId.Value
            Dim lDescriptions As String() = Nothing

            Select Case aPrice.PriceableObjectType
                Case GetType(SampleTypeRecord).Name
                    ' These rows are ordered by ACTIVE_STR only, not by VERSION. The array holds
                    ' DESCRIPTION at index 0 and SHORT_DESC at index 1, and both are read back by
                    ' position below.
                    lDescriptions = Session.Context.RndvSt.Where(Function(x) x.UNIQUE_ID = lId).OrderByDescending(Function(x) x.ACTIVE_STR).Select(Function(x) New String() {x.DESCRIPTION, x.SHORT_DESC}).FirstOrDefault()
                Case GetType(RequestTemplateRecord).Name
                    lDescriptions = Session.Context.RndvRt.Where(Function(x) x.UNIQUE_ID = lId).OrderByDescending(Function(x) x.ACTIVE_STR).Select(Function(x) New String() {x.DESCRIPTION, x.SHORT_DESC}).FirstOrDefault()
                Case GetType(RndvPp).Name
                    lDescriptions = Session.Context.RndvPp.Where(Function(x) x.UNIQUE_ID = lId).OrderByDescending(Function(x) x.ACTIVE_STR).Select(Function(x) New String() {x.DESCRIPTION, x.SHORT_DESC}).FirstOrDefault()
                Case GetType(RndvPr).Name
                    lDescriptions = Session.Context.RndvPr.Where(Function(x) x.UNIQUE_ID = lId).OrderByDescending(Function(x) x.ACTIVE_STR).Select(Function(x) New String() {x.DESCRIPTION, x.SHORT_DESC}).FirstOrDefault()
                Case GetType(RndvMt).Name
                    lDescriptions = Session.Context.RndvMt.Where(Function(x) x.UNIQUE_ID = lId).OrderByDescending(Function(x) x.ACTIVE_STR).Select(Function(x) New String() {x.DESCRIPTION, x.SHORT_DESC}).FirstOrDefault()
                Case GetType(RndvMaterial).Name
                    ' For a material the short description is MA_VALUE, the same field
                    ' GetPriceableObjectId searches.
                    lDescriptions = Session.Context.RndvMaterial.Where(Function(x) x.MA = lId).Select(Function(x) New String() {x.DESCRIPTION, x.MA_VALUE}).FirstOrDefault()
                Case GetType(RndvPcGo).Name
                    lDescriptions = Session.Context.RndvPcGo.Where(Function(x) x.ID = lId).Select(Function(x) New String() {x.DESCRIPTION, x.SHORT_DESC}).FirstOrDefault()
            End Select

            ' lDescriptions stays Nothing both when no row matches and when the type is not
            ' listed, and either case leaves the DTO unchanged.
            If lDescriptions IsNot Nothing Then
                aPrice.PriceableObjectDescription = lDescriptions(0)
                aPrice.PriceableObjectShortDescription = lDescriptions(1)
            End If
        End Sub

        ''' <summary>
        ''' The price context's description, and each context key's description from the
        ''' context's details of the same position (SEQ 1 to 5).
        ''' </summary>
        Friend Sub FillContextDescriptions(ByVal aPrice As PriceHeaderDTO)
            ' A context of 0 is treated the same as no context.
            If Not aPrice.Context.HasValue OrElse aPrice.Context.Value = 0 Then Return
            Dim lContextId As Decimal = aPrice.Context.Value
            ' A missing context leaves all six context descriptions unset.
            Dim lContext As RndvContext = Session.Context.RndvContext.FirstOrDefault(Function(x) x.CONTEXT = lContextId)
            If lContext Is Nothing Then Return

            aPrice.PriceContextDescription = lContext.DESCRIPTION
            ' The details are loaded once and filtered in memory for each of the five positions. A
            ' position with no detail gives Nothing for its key description.
            Dim lDetails = Session.Context.RndvContextDetails.Where(Function(x) x.CONTEXT = lContextId).ToList()
            aPrice.ContextKey1Description = lDetails.Where(Function(x) x.SEQ = 1).Select(Function(x) x.DESCRIPTION).FirstOrDefault()
            aPrice.ContextKey2Description = lDetails.Where(Function(x) x.SEQ = 2).Select(Function(x) x.DESCRIPTION).FirstOrDefault()
            aPrice.ContextKey3Description = lDetails.Where(Function(x) x.SEQ = 3).Select(Function(x) x.DESCRIPTION).FirstOrDefault()
            aPrice.ContextKey4Description = lDetails.Where(Function(x) x.SEQ = 4).Select(Function(x) x.DESCRIPTION).FirstOrDefault()
            aPrice.ContextKey5Description = lDetails.Where(Function(x) x.SEQ = 5).Select(Function(x) x.DESCRIPTION).FirstOrDefault()
        End Sub

        ''' <summary>
        ''' Names the priceable object's kind by its object type (SampleType, RequestTemplate,
        ''' ParameterProfile, ParameterDefinition, MethodDefinition, Material); other kinds keep
        ''' their class name.
        ''' </summary>
        Friend Sub MapObjectTypes(ByVal aPrice As PriceHeaderDTO)
            ' The dictionary is rebuilt on every call. Its keys are the class names
            ' GetPriceableObjectId switches on, except RndvPcGo.
            Dim lObjectTypes As New Dictionary(Of String, ObjectType) From {
                {GetType(SampleTypeRecord).Name, ObjectType.SampleType},
                {GetType(RequestTemplateRecord).Name, ObjectType.RequestTemplate},
                {GetType(RndvPp).Name, ObjectType.ParameterProfile},
                {GetType(RndvPr).Name, ObjectType.ParameterDefinition},
                {GetType(RndvMt).Name, ObjectType.MethodDefinition},
                {GetType(RndvMaterial).Name, ObjectType.Material}
            }
            Dim lObjectType As ObjectType
            ' The Nothing check is needed because Dictionary.TryGetValue throws on a Nothing key.
            ' For example, RndvMt's class name gives "MethodDefinition" through the enum's
            ' ToString.
            If aPrice.PriceableObjectType IsNot Nothing AndAlso lObjectTypes.TryGetValue(aPrice.PriceableObjectType, lObjectType) Then
                aPrice.PriceableObjectTypeDescription = lObjectType.ToString()
            Else
                ' A Nothing type leaves this description Nothing.
                aPrice.PriceableObjectTypeDescription = aPrice.PriceableObjectType
            End If
        End Sub

        ''' <summary>The price's details (quantity steps), ordered by sequence.</summary>
        Friend Function GetPriceDetails(ByVal aPriceId As Decimal?) As List(Of PriceDetailDTO)
            ' The projection runs in the query and ToList materialises it. Sequence is the key
            ' that UpdatePriceDetails later matches on.
            Return Session.Context.RndvPcDetails.Where(Function(x) x.PC = aPriceId).OrderBy(Function(x) x.SEQ).
                Select(Function(x) New PriceDetailDTO With {.ParentId = x.PC, .Quantity = x.QUANTITY, .Price = x.PRICE, .Sequence = x.SEQ}).ToList()
        End Function

#End Region

#Region "Saving"

        ''' <summary>
        ''' Every header column is copied except PC and WHAT, which the caller sets, so the same
        ''' mapping serves both insert and update.
        ''' </summary>
        Private Shared Sub MapToEntity(ByVal aSource As PriceHeaderDTO, ByVal aDestination As RndvPc)
            aDestination.OBJECT_TYPE = aSource.PriceableObjectType
            aDestination.OBJ_UNIQUE_ID = aSource.PriceableObjectId
            aDestination.PRICE = aSource.Price
            aDestination.DISCOUNT = aSource.Discount
            ' The Boolean is stored as the string "1" or "0".
            aDestination.DISCOUNT_RELATIVE = If(aSource.IsDiscountRelative, "1", "0")
            aDestination.EFFECTIVE_FROM = aSource.EffectiveFrom
            aDestination.EFFECTIVE_TILL = aSource.EffectiveTill
            aDestination.PRICE_TYPE = aSource.PriceType
            aDestination.CONTEXT = aSource.Context
            aDestination.CONTEXT_KEY1 = aSource.CONTEXT_KEY1
            aDestination.CONTEXT_KEY2 = aSource.CONTEXT_KEY2
            aDestination.CONTEXT_KEY3 = aSource.CONTEXT_KEY3
            aDestination.CONTEXT_KEY4 = aSource.CONTEXT_KEY4
            aDestination.CONTEXT_KEY5 = aSource.CONTEXT_KEY5
        End Sub

        ''' <summary>Details are matched by sequence; each change is audited.</summary>
        Private Sub UpdatePriceDetails(ByVal aPriceId As Decimal, ByVal aNewDetails As IEnumerable(Of PriceDetailDTO), ByVal aOldDetails As IEnumerable(Of PriceDetailDTO))
            ' The stored details are loaded once, and both loops below look rows up by SEQ in this
            ' list instead of querying again.
            Dim lStored = Session.Context.RndvPcDetails.Where(Function(x) x.PC = aPriceId).ToList()

            ' An old sequence missing from the new list counts as removed. For example, old
            ' sequences 1, 2 and 3 with new 1 and 3 remove sequence 2. A removed sequence that has
            ' no stored row is skipped.
            For Each lOld In aOldDetails.Where(Function(o) Not aNewDetails.Any(Function(n) n.Sequence = o.Sequence))
                Dim lSequence As Decimal = lOld.Sequence
                Dim lEntity = lStored.FirstOrDefault(Function(x) x.SEQ = lSequence)
                If lEntity IsNot Nothing Then
                    ' WHAT is set before removal, so the audit text is on the entity when it is
                    ' deleted.
                    lEntity.WHAT = What.PriceDetailRemoved.GetDescription()
                    Session.Context.RndvPcDetails.RemoveFast(Session.Context, lEntity)
                End If
            Next

            ' Each new detail is matched to the stored row with its sequence, not to the old list.
            ' A detail missing from the database is therefore created even if the old list
            ' contained it.
            For Each lNew In aNewDetails
                Dim lSequence As Decimal = lNew.Sequence
                Dim lEntity = lStored.FirstOrDefault(Function(x) x.SEQ = lSequence)
                If lEntity Is Nothing Then
                    ' A new row is created for a sequence that has no stored row, under this
                    ' price's ID.
                    lEntity = New RndvPcDetails With {.PC = aPriceId, .SEQ = lSequence, .QUANTITY = lNew.Quantity, .PRICE = lNew.Price}
                    lEntity.WHAT = What.PriceDetailCreated.GetDescription()
                    Session.Context.RndvPcDetails.AddFast(Session.Context, lEntity)
                ElseIf Not Object.Equals(lEntity.QUANTITY, lNew.Quantity) OrElse Not Object.Equals(lEntity.PRICE, lNew.Price) Then
                    lEntity.QUANTITY = lNew.Quantity
                    lEntity.PRICE = lNew.Price
                    lEntity.WHAT = What.PriceDetailUpdated.GetDescription()
                End If
            Next
        End Sub

#End Region

    End Class
End Namespace
