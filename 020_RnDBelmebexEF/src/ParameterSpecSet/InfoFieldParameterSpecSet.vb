' Reads and writes the parameter specification grids attached to info fields, both on the
' definition side (header row per info field version, spec rows per info profile field) and on the
' specification side (info items of a specification). Helper objects for mapping, attributes,
' layouts, dynamic attributes and units are created lazily on first use and all share the base
' class's session. Read methods look up rows in the session's context, map them through the
' assembler and fill formatted limit strings. Update either imports every spec as a new row when
' no old grid is given, or runs Save, which numbers unsequenced specs, then adds or updates each
' spec and removes the ones left over. All writes only stage additions, edits and removals in the
' context and stamp audit WHAT markers; nothing here commits them.
Imports System.Data.Entity
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.Interfaces

Imports RnD.BusinessLayer.Interfaces.Model

Imports RnD.Belmebex.EF.ModelAssemblers
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.InfoField
Imports RnD.BusinessLayer.EF.ExtensionMethods.ExtensionMethods
Imports RnD.BusinessLayer.EF
Imports RnD.Common.History
Imports RnD.Common.Exceptions
Imports RnD.Common.Common
Imports RnD.BusinessLayer.EF.Navigable

Namespace ParameterSpecSet

    Public Class InfoFieldParameterSpecSet
        Inherits InfoFieldParameterSpecSetBase(Of SpecificationInfoItemRecord)
        Implements ISpecificationInfoFieldParameterSpecSet

        ''' <summary>
        ''' Treats two parameter rows as equal when their PR values are equal, whatever their other
        ''' columns hold.
        ''' </summary>
        Private Class RndvPrComparer
            Implements IEqualityComparer(Of RndvPr)

            Public Overloads Function Equals(x As RndvPr, y As RndvPr) As Boolean Implements IEqualityComparer(Of RndvPr).Equals
                Return x.PR.Equals(y.PR)
            End Function

            Public Overloads Function GetHashCode(obj As RndvPr) As Integer Implements IEqualityComparer(Of RndvPr).GetHashCode
                ' Equal PR values convert to the same integer, so the hash agrees with Equals.
                Return Convert.ToInt32(obj.PR)
            End Function

        End Class


#Region "Members"
        ''' <summary>
        ''' Cached helpers, each created on first use by the matching property below; all except the
        ''' assembler are bound to this instance's session.
        ''' </summary>
        Private mAssembler As ParameterSpecSetAssembler = Nothing
        Private mAttributes As InfoFieldParameterSpecSetAttributes = Nothing
        Private mStandaloneAttributes As RnD.BusinessLayer.EF.Attributes = Nothing
        Private mLayout As RnD.BusinessLayer.EF.Layout.Layout
        Private mDynamicAttributes As RnD.BusinessLayer.EF.Layout.DynamicAttributes = Nothing
        Private _mUnitPropertyHandler As BusinessLayer.EF.Unit.UnitPropertyHandler = Nothing

#End Region

        Public Sub New(ByVal aSession As Interfaces.ISession(Of Model.EF.RnDConnection))
            MyBase.New(aSession)
        End Sub
        ''' <summary>
        ''' Lazily created unit handler, used by GetTranslatedUnits to translate unit names.
        ''' </summary>
        Private ReadOnly Property UnitPropertyHandler As BusinessLayer.EF.Unit.UnitPropertyHandler
            Get
                If _mUnitPropertyHandler Is Nothing Then
                    _mUnitPropertyHandler = New BusinessLayer.EF.Unit.UnitPropertyHandler(MyBase.Session)
                End If
                Return _mUnitPropertyHandler
            End Get
        End Property

#Region "Properties"
        ''' <summary>
        ''' The assembler takes no session, unlike the other lazily created helpers.
        ''' </summary>
        Private ReadOnly Property Assembler As ParameterSpecSetAssembler
            Get
                If mAssembler Is Nothing Then
                    mAssembler = New ParameterSpecSetAssembler()
                End If
                Return mAssembler
            End Get
        End Property

        Private ReadOnly Property Attributes As InfoFieldParameterSpecSetAttributes
            Get
                If mAttributes Is Nothing Then
                    mAttributes = New InfoFieldParameterSpecSetAttributes(MyBase.Session)
                End If
                Return mAttributes
            End Get
        End Property

        Private ReadOnly Property StandaloneAttributes As RnD.BusinessLayer.EF.Attributes
            Get
                If mStandaloneAttributes Is Nothing Then
                    mStandaloneAttributes = New RnD.BusinessLayer.EF.Attributes(MyBase.Session)
                End If
                Return mStandaloneAttributes
            End Get
        End Property

        Private ReadOnly Property Layout As RnD.BusinessLayer.EF.Layout.Layout
            Get
                If mLayout Is Nothing Then
                    mLayout = New RnD.BusinessLayer.EF.Layout.Layout(MyBase.Session)
                End If
                Return mLayout
            End Get
        End Property

        Private ReadOnly Property DynamicAttributes As RnD.BusinessLayer.EF.Layout.DynamicAttributes
            Get
                If mDynamicAttributes Is Nothing Then
                    mDynamicAttributes = New RnD.BusinessLayer.EF.Layout.DynamicAttributes(MyBase.Session)
                End If
                Return mDynamicAttributes
            End Get
        End Property
#End Region

#Region "Read Specifications"

        ''' <summary>
        ''' The base method takes the parameter id and version first, then the nodes, then the
        ''' specification id and version, so the arguments are passed in that order.
        ''' </summary>
        Public Function GetSpecSetFromParameter(aSp As Decimal, aSpVersion As Decimal, aIcNode As Decimal, aIiNode As Decimal, aParamId As Decimal, aParamVersion As Decimal) As ParameterPPSGFullDTO Implements ISpecificationInfoFieldParameterSpecSet.GetSpecSetFromParameter

            Return MyBase.GetSpecSetForParameter(aParamId, aParamVersion, aIcNode, aIiNode, aSp, aSpVersion)

        End Function


        Public Function GetHeader(aInfoFieldId As Decimal, aInfoFieldVersion As Decimal) As PPSGGridSpecificationDTO Implements ISpecificationInfoFieldParameterSpecSet.GetHeader
            ' SingleOrDefault throws when more than one header row matches the info field and
            ' version.
            Dim lIePp = MyBase.Session.Context.RndvIePp.SingleOrDefault(Function(lIePp1) lIePp1.IE = aInfoFieldId AndAlso lIePp1.IE_VERSION = aInfoFieldVersion)

            Dim lDTO = Assembler.Map(lIePp)
            ' Layout details come from the layout and layout version carried on the mapped DTO.
            lDTO.LayoutDetails = Layout.GetLayoutDetails(lDTO.Layout, lDTO.LayoutVersion)
            Return lDTO
        End Function

        ''' <summary>
        ''' Builds the full grid of one info field inside an info profile: the field version is
        ''' resolved through GetCorrectVersion, the header row must exist exactly once (Single
        ''' throws otherwise), and each matching spec row, ordered by ORDER_NUMBER, becomes one
        ''' ParameterPPSGFullDTO with formatted limits, attributes and, when a layout exists,
        ''' dynamic attributes.
        ''' </summary>
        Public Function GetFull(aInfoProfileId As Decimal, aInfoProfileVersion As Decimal, aInfoFieldId As Decimal, aInfoFieldVersion As Decimal, aInfoFieldSequence As Decimal) As PPSGGridSpecificationDTO Implements ISpecificationInfoFieldParameterSpecSet.GetFull
            'Get Grid
            Dim lIiVersion = MyBase.GetCorrectVersion(Of RndvIe)(aInfoFieldId, aInfoFieldVersion)
            ' LY and LY_VERSION must be set on this header; Value on an empty nullable throws
            ' before any spec is read.
            Dim lIePp = MyBase.Session.Context.RndvIePp.Single(Function(lIe) lIe.IE = aInfoFieldId AndAlso lIe.IE_VERSION = lIiVersion)
            Dim lDto = New PPSGGridSpecificationDTO()

            'Get Layout
            Dim lLayout = Layout.GetFull(lIePp.LY.Value, lIePp.LY_VERSION.Value)
            ' Layout.GetFull may return Nothing; the grid then has no layout details and, at the
            ' check further down, no dynamic attributes.
            If lLayout IsNot Nothing Then
                lDto.LayoutDetails = lLayout.LayoutDetails
            End If

            'Get Structures

            Dim lIpIePs = MyBase.Session.Context.RndvIpIePs.Where(Function(lPs) (lPs.IP = aInfoProfileId AndAlso lPs.VERSION = aInfoProfileVersion) AndAlso lPs.IE = aInfoFieldId AndAlso lPs.IE_SEQ = aInfoFieldSequence).OrderBy(Function(x) x.ORDER_NUMBER)
            Dim lSpecList = New List(Of ParameterPPSGFullDTO)
            For Each lIiPs In lIpIePs
                ' Resolves the parameter definition row that this spec row refers to, used by the
                ' assembler for the definition-side fields.
                Dim lRndvPr = New NavigableRndvIpIePs(MyBase.Session, lIiPs, True).RndvPr
                Dim lSpecification = Assembler.Map(lIiPs, lRndvPr)
                ' Only Continuous and Batch are passed through; any other stored FREQ_TP value is
                ' shown as Undefined, which Update later rejects.
                lSpecification.FrequencyType = If(lIiPs.FREQ_TP = FrequencyType.Continuous Or lIiPs.FREQ_TP = FrequencyType.Batch, lSpecification.FrequencyType, FrequencyType.Undefined)
                FillFormattedProperties(lSpecification, lSpecification.Format)
                ' Attributes are found by profile, profile version, field id, field sequence and
                ' the row's own PR_SEQ.
                lSpecification.Attributes = Attributes.GetFull(aInfoProfileId, aInfoProfileVersion, aInfoFieldId, aInfoFieldSequence, lIiPs.PR_SEQ)
                If lLayout IsNot Nothing Then
                    ' Dynamic attributes need the layout id, so they are only loaded when a layout
                    ' was found.
                    lSpecification.DynamicAttributes = DynamicAttributes.GetDynamicAttributes(lIiPs.IP, lIiPs.VERSION, lIiPs.IE, lIiPs.IE_VERSION, lIiPs.IE_SEQ, lLayout.ID.Value, lIiPs.PR, lIiPs.PR_VERSION, lIiPs.PR_SEQ, Nothing)
                End If
                lSpecList.Add(lSpecification)
            Next
            lDto.SpecSet = lSpecList

            Return lDto

        End Function
        ''' <summary>
        ''' Copies every parameter definition of a parameter profile into spec DTOs with formatted
        ''' limits and mapped attributes; the list is built in memory, so the returned IQueryable
        ''' runs its queries over objects, not the database.
        ''' </summary>
        Public Function GetSpecSetCopyOfParameterProfile(aParameterProfile As Decimal, aParameterProfileVersion As Decimal) As IQueryable(Of ParameterPPSGSpecificationDTO) Implements ISpecificationInfoFieldParameterSpecSet.GetSpecSetCopyOfParameterProfile
            Dim lParameterProfilePart As New RnD.BusinessLayer.EF.ParameterProfile.ParameterProfile(MyBase.Session)
            Dim lParameterProfileSpecSet = lParameterProfilePart.GetFull(aParameterProfile, aParameterProfileVersion, 0, " ", " ", " ", " ", " ", False)
            Dim lResult As New List(Of ParameterPPSGSpecificationDTO)
            Dim lParamDefinition As ParameterPPSGSpecificationDTO
            For Each lPpPrFullDto As ParameterProfileParameterDefinitionFullDTO In lParameterProfileSpecSet.ParameterDefinitions
                lParamDefinition = Assembler.Map(lPpPrFullDto)
                FillFormattedProperties(lParamDefinition, lParamDefinition.Format)
                ' The attribute mapping is given 1 and 1 as parent id and version plus the
                ' definition's Sequence; an empty Sequence makes Value throw.
                lParamDefinition.Attributes = Attributes.MapToSpecSetAttributes(1, 1, lPpPrFullDto.Sequence.Value, lPpPrFullDto.Attributes)
                lResult.Add(lParamDefinition)
            Next
            Return lResult.AsQueryable
        End Function

#End Region

#Region "Update Definitions"
        ''' <summary>
        ''' Shadows the base member. With no header row for the field version, a new one is staged
        ''' from the new grid DTO, keyed to the field, with -1 in LY_VERSION and PP_VERSION. With a
        ''' header row, nothing happens unless the new and old grid DTOs differ.
        ''' </summary>
        Public Shadows Sub UpdateDefinition(aInfoFieldId As Decimal, aInfoFieldVersion As Decimal, aNewParameterSpecSetGridInfo As ParameterSpecSetGridDTO, aOldParameterSpecSetGridInfo As ParameterSpecSetGridDTO) Implements ISpecificationInfoFieldParameterSpecSet.UpdateDefinition

            Dim lRndvIePp = MyBase.Session.Context.RndvIePp.FindFast(MyBase.Session.Context, aInfoFieldId, aInfoFieldVersion)
            If lRndvIePp Is Nothing Then
                lRndvIePp = Assembler.Map(aNewParameterSpecSetGridInfo)
                lRndvIePp.LY_VERSION = -1
                lRndvIePp.PP_VERSION = -1
                lRndvIePp.IE = aInfoFieldId
                lRndvIePp.IE_VERSION = aInfoFieldVersion
                MyBase.Session.Context.RndvIePp.AddFast(MyBase.Session.Context, lRndvIePp)
            Else
                ' The comparer is the one CompareObjectsUtils configures for
                ' ParameterSpecSetGridDTO.
                Dim compareLogic As CompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(ParameterSpecSetGridDTO))
                Dim lResult = compareLogic.Compare(aNewParameterSpecSetGridInfo, aOldParameterSpecSetGridInfo)
                If lResult.Differences.Any Then
                    Dim lTempDTO = Assembler.Map(lRndvIePp)
                    ' The comparison result is applied to a DTO built from the stored row, and
                    ' that DTO is mapped back onto the tracked entity, so the header is edited in
                    ' place instead of replaced.
                    lResult.SetObjectDifferenceOnly(lTempDTO)
                    Assembler.Map(lTempDTO, lRndvIePp)
                End If

            End If
        End Sub

#End Region

#Region "Update Standard"
        ''' <summary>
        ''' Update items in grid.
        ''' </summary>
        ''' <param name="aNewParameterSpecSetGrid">Values to be saved.</param>
        ''' <param name="aOldParameterSpecSetGrid">Values of the grid before updating (used for comparing). Note: there can be differences between master and aOldParameterSpecSetGrid regarding attributes. Ex. If user did modificationa and added an attribute but in the same time another user change an existing value => a merge should be done in spec attribute when aOldParameterSpecSetGrid is more recent then what is in database  </param>
        ''' <param name="aParent">Info field made parent to save </param>
        ''' <remarks></remarks>
        Public Shadows Sub Update(aNewParameterSpecSetGrid As PPSGGridFullDTO, aOldParameterSpecSetGrid As PPSGGridFullDTO, aParent As RndvIpIe, aLayoutDetails As List(Of LayoutDetailDTO)) Implements ISpecificationInfoFieldParameterSpecSet.Update

            ' With no old grid, every spec not flagged IsNewEntity is staged as a new row marked
            ' Imported; an Undefined frequency throws a plain Exception, leaving the rows staged
            ' before it in the context.
            If aOldParameterSpecSetGrid Is Nothing Then
                For Each lSpecification As ParameterPPSGFullDTO In aNewParameterSpecSetGrid.SpecSet
                    If lSpecification.IsNewEntity Then Continue For
                    If lSpecification.FrequencyType = FrequencyType.Undefined Then
                        Throw New Exception("Frequency type undefined!")
                    End If
                    Dim lIpIePs = Assembler.Map(lSpecification, aParent)
                    lIpIePs.WHAT = What.Imported.ToString()
                    ' The audit description carries the info field short description under
                    ' IE_SHORT_DESC, from GetShortDesc.
                    lIpIePs.SetAuditWhatDescription(lIpIePs.WHAT, MyBase.Session, Nothing, GetShortDesc(lIpIePs))
                    lIpIePs.PR_VERSION = -1
                    MyBase.Session.Context.RndvIpIePs.AddFast(MyBase.Session.Context, lIpIePs)


                    ' Attributes point at the new row's IP, VERSION and IE_SEQ and go in as all
                    ' new (empty old list); unlike AddSpec, no secondary parent keys are set here.
                    If lSpecification.Attributes IsNot Nothing AndAlso lSpecification.Attributes.Any Then
                        Dim lAttributes As List(Of AttributeDTO) = lSpecification.Attributes.ToList
                        For Each lAttribute As AttributeDTO In lAttributes
                            lAttribute.ParentId = lIpIePs.IP
                            lAttribute.ParentVersion = lIpIePs.VERSION
                            lAttribute.ParentNode = lIpIePs.IE_SEQ
                        Next
                        Attributes.Update(lAttributes, New List(Of AttributeDTO), lIpIePs)
                    End If


                    If lSpecification.DynamicAttributes IsNot Nothing AndAlso lSpecification.DynamicAttributes.Any Then
                        ' Dynamic attributes are likewise passed with an empty old list, together
                        ' with the caller's layout details.
                        DynamicAttributes.Update(lSpecification.DynamicAttributes.ToList(), New List(Of DynamicAttributeDTO)(), lIpIePs, aLayoutDetails)
                    End If
                Next
            Else
                ' With an old grid, Save diffs new against old; it removes matched entries from
                ' the old grid's SpecSet, so the caller's object is changed.
                Save(aNewParameterSpecSetGrid, aOldParameterSpecSetGrid, aParent, aLayoutDetails)
            End If

            ' Runs after either path. Only audit rows already tracked in the context (Local, no
            ' database query) for the parent's profile, version, field and field sequence are
            ' found, and each gets AU_VERSION -1.
            Dim lIpIePs_RndvIpIePsAu = Session.Context.RndvIpIePsAu.Local.Where(Function(x) x.IP = aParent.IP AndAlso x.VERSION = aParent.VERSION AndAlso x.IE = aParent.IE AndAlso x.IE_SEQ = aParent.SEQ).ToList()

            lIpIePs_RndvIpIePsAu.ForEach(Sub(x)
                                             x.AU_VERSION = -1
                                             Return
                                         End Sub)

        End Sub


#End Region
        ''' <summary>
        ''' aEntityVersion is optional in the signature but its Value is read, so it must be given.
        ''' The spec info item is found through GetInfoField and the info card link is looked up in
        ''' Local first, then in the database. If the info card's profile has rows for this field
        ''' with the info item's IDENTIFIER, the parameters come from the info card; otherwise they
        ''' come from the parameter profile of the header row.
        ''' </summary>
        Public Overrides Function GetParametersForSpecsGridOpSide(ByVal aInfoCardId As Decimal, aIcNode As Decimal,
                                                          ByVal aInfoFieldId As Decimal, ByVal aIiNode As Decimal, ByVal aEntityId As Decimal, Optional ByVal aEntityVersion As Decimal? = Nothing) As System.Linq.IQueryable(Of ParameterPPSGFullDTO) Implements ISpecificationInfoFieldParameterSpecSet.GetParametersForSpecsGridOpSide
            Dim lIeVersion = GetInfoField(aIcNode, aIiNode, aEntityId, aEntityVersion.Value)
            ' Local first finds links added or changed in this session that the database does not
            ' hold yet.
            Dim lIc = MyBase.Session.Context.RndvSpIc.Local.FirstOrDefault(Function(x) x.SP = aEntityId AndAlso x.SP_VERSION = aEntityVersion.Value AndAlso x.ICNODE = aIcNode)
            If lIc Is Nothing Then
                lIc = MyBase.Session.Context.RndvSpIc.FirstOrDefault(Function(x) x.SP = aEntityId AndAlso x.SP_VERSION = aEntityVersion.Value AndAlso x.ICNODE = aIcNode)
            End If
            ' GetInfoField must have found a record; its II and IE_VERSION select the header row,
            ' which may be Nothing.
            Dim lIePp = MyBase.Session.Context.RndvIePp.FirstOrDefault(Function(x) x.IE = lIeVersion.II AndAlso x.IE_VERSION = lIeVersion.IE_VERSION.Value)

            ' The info card link must exist and carry IP_VERSION, which selects the profile
            ' version searched.
            Dim lIes = (From x In MyBase.Session.Context.RndvIpIe
                           Where x.IP = aInfoCardId AndAlso
                                 x.VERSION = lIc.IP_VERSION.Value AndAlso
                                 x.IE = aInfoFieldId AndAlso
                                 x.IDENTIFIER.Equals(lIeVersion.IDENTIFIER)).ToList
            If lIes.Any Then
                Return GetInfoCardParameters(lIes, aInfoCardId, aInfoFieldId, lIePp)
            Else
                Return GetParametersForParameterProfile(lIePp)
            End If

        End Function
        ''' <summary>
        ''' Delegates unchanged to the base implementation.
        ''' </summary>
        Public Function GetSpecificationParameterUnits(ByVal aInfoFieldId As Decimal, ByVal aInfoFieldVersion As Decimal, ByVal aParameter As Decimal) As System.Linq.IQueryable(Of String) Implements ISpecificationInfoFieldParameterSpecSet.GetSpecificationParameterUnits
            Return MyBase.GetSpecificationParameterUnits(aInfoFieldId, aInfoFieldVersion, aParameter)
        End Function

        ''' <summary>
        ''' The parameter definitions the grid of an info field definition offers: those of its
        ''' parameter group, in SEQ order, each in its active version.
        ''' </summary>
        Public Function GetParametersForSpecsGrid(aInfoFieldId As Decimal, aInfoFieldVersion As Decimal) As IQueryable(Of ParameterDefinitionFullDTO) Implements ISpecificationInfoFieldParameterSpecSet.GetParametersForSpecsGrid
            ' The field version is resolved first, so the header row used is the one of the
            ' correct version.
            Dim lIeVersion = GetCorrectVersion(Of RndvIe)(aInfoFieldId, aInfoFieldVersion)
            Dim lIePp = Session.Context.RndvIePp.FirstOrDefault(Function(x) x.IE = aInfoFieldId AndAlso x.IE_VERSION = lIeVersion)
            ' Each definition is looked up in the version GetCorrectVersion picks from PR_VERSION,
            ' or from -1 when PR_VERSION is empty; definitions not found are dropped, and ToList
            ' runs the mapping once before wrapping the list.
            Return (From lPpPr In GetPpPrsOfParameterGroup(lIePp).OrderBy(Function(x) x.SEQ)
                    Let lPr = Session.Context.RndvPr.FindFast(Session.Context, lPpPr.PR, GetCorrectVersion(Of RndvPr)(lPpPr.PR, lPpPr.PR_VERSION.GetValueOrDefault(-1)))
                    Where lPr IsNot Nothing
                    Select Global.RnD.BusinessLayer.EF.Common.CustomMapper.RndvPr_FullDtoCompiled(lPr)).ToList.AsQueryable
        End Function

        ''' <summary>
        ''' Builds the assignable grid for id with version -1 and zero nodes, then returns the spec
        ''' for paramId; First throws when no spec matches, and an empty ParameterDefinition makes
        ''' Value throw inside the predicate.
        ''' </summary>
        Public Function GetEmptySpecSetFromPpPr(ByVal id As Decimal, ByVal paramId As Decimal) As ParameterPPSGFullDTO Implements ISpecificationInfoFieldParameterSpecSet.GetEmptySpecSetFromPpPr

            Return MyBase.GetAssignableSpecsGrid(id, -1, 0, 0, 0).SpecSet.First(Function(x) x.ParameterDefinition.Value = paramId)

        End Function

        ''' <summary>
        ''' True only when a spec info item matching all six keys has display type
        ''' ParameterProfileGrid; this queries the database, so unsaved changes in the session are
        ''' not seen.
        ''' </summary>
        Public Function IsPPSGInfoField(aSp As Decimal, aVersion As Decimal, aInfoCard As Decimal, aInfoCardNode As Decimal, aInfoField As Decimal, aInfoFieldNode As Decimal) As Boolean Implements ISpecificationInfoFieldParameterSpecSet.IsPPSGInfoField
            Return Session.Context.RndvSpIi.Any(Function(x) x.SP = aSp AndAlso
                                                     x.SP_VERSION = aVersion AndAlso
                                                     x.IC = aInfoCard AndAlso x.ICNODE = aInfoCardNode AndAlso x.II = aInfoField AndAlso x.IINODE = aInfoFieldNode AndAlso
                                                     x.DSP_TP = DisplayType.ParameterProfileGrid)
        End Function

        ''' <summary>
        ''' Looks in the context's tracked rows first and falls back to a database query; returns
        ''' Nothing when neither has the item. aEntityVersion must have a value.
        ''' </summary>
        Protected Overrides Function GetInfoField(aIcNode As Decimal, aIiNode As Decimal, aEntityId As Decimal, Optional aEntityVersion As Decimal? = Nothing) As SpecificationInfoItemRecord
            Dim lEntity = MyBase.Session.Context.RndvSpIi.Local.FirstOrDefault(Function(x) x.SP = aEntityId AndAlso
                                                                                 x.SP_VERSION = aEntityVersion.Value AndAlso
                                                                                 x.ICNODE = aIcNode AndAlso
                                                                                 x.IINODE = aIiNode)
            If lEntity Is Nothing Then
                lEntity = MyBase.Session.Context.RndvSpIi.FirstOrDefault(Function(x) x.SP = aEntityId AndAlso
                                                                                 x.SP_VERSION = aEntityVersion.Value AndAlso
                                                                                 x.ICNODE = aIcNode AndAlso
                                                                                 x.IINODE = aIiNode)
            End If
            Return lEntity
        End Function

        Protected Overrides Function GetInfoProfileVersion(aRndvSpIi As SpecificationInfoItemRecord) As Decimal
            ' Reads the profile version through the item's info card navigation; the link must
            ' exist and IP_VERSION must be set.
            Return aRndvSpIi.RndvSpIc.IP_VERSION.Value
        End Function

        ''' <summary>
        ''' The database is queried only when the session tracks no matching audit rows. For
        ''' example, with one matching row in Local and three in the database, only the local one is
        ''' returned.
        ''' </summary>
        Protected Overrides Function GetSpecSetParameterAttributes(aIcNode As Decimal, aIiNode As Decimal, aEntityId As Decimal, Optional aEntityVersion As Decimal? = Nothing) As List(Of AttributeDTO)
            Dim lQuery =
                    From x In MyBase.Session.Context.RndvSpIiPpsgAu.Local
                           Where x.SP = aEntityId AndAlso
                                 x.SP_VERSION = aEntityVersion.Value AndAlso
                                 x.ICNODE = aIcNode AndAlso
                                 x.IINODE = aIiNode

            If lQuery Is Nothing OrElse lQuery.Any = False Then

                lQuery =
                From x In MyBase.Session.Context.RndvSpIiPpsgAu
                Where x.SP = aEntityId AndAlso
                        x.SP_VERSION = aEntityVersion.Value AndAlso
                        x.ICNODE = aIcNode AndAlso
                        x.IINODE = aIiNode

            End If


            ' AsQueryable lets the same mapping run over either the in-memory rows or the database
            ' query.
            Dim lResult = lQuery.AsQueryable.Select(RnD.BusinessLayer.EF.Common.CustomMapper.RndvSpIiPpsgAu_Dto).ToList

            Return lResult
        End Function

        ''' <summary>
        ''' Returns a dictionary with one key, IE_SHORT_DESC, for audit descriptions. The info field
        ''' comes from navigation, falling back to a database lookup by IE and IE_VERSION; an empty
        ''' string is stored when neither finds it.
        ''' </summary>
        Private Function GetShortDesc(aRndvIpIePs As RndvIpIePs) As Dictionary(Of String, Object)


            Dim lResult As New Dictionary(Of String, Object)
            Dim lIe = New NavigableRndvIpIePs(MyBase.Session, aRndvIpIePs, True).RndvIe
            Dim lShortDesc As String = ""

            If lIe Is Nothing Then
                'Get the info field
                Dim lIeEntity = MyBase.Session.Context.RndvIe.FirstOrDefault(Function(x) x.IE = aRndvIpIePs.IE AndAlso x.VERSION = aRndvIpIePs.IE_VERSION)
                If lIeEntity IsNot Nothing Then
                    lShortDesc = lIeEntity.SHORT_DESC
                End If
            Else
                lShortDesc = lIe.SHORT_DESC
            End If

            lResult.Add("IE_SHORT_DESC", lShortDesc)
            Return lResult
        End Function
#Region "Formatting"

        ''' <summary>
        ''' Fills the seven string limit fields from their numeric values with the same format;
        ''' empty values stay Nothing.
        ''' </summary>
        Private Sub FillFormattedProperties(ByVal aSpec As ParameterPPSGSpecificationDTO, ByVal aFormat As String)
            aSpec.StringHighLimit = GetFormattedValue(aSpec.HighLimit, aFormat)
            aSpec.StringHighSpec = GetFormattedValue(aSpec.HighSpec, aFormat)
            aSpec.StringHighDeviation = GetFormattedValue(aSpec.HighDeviation, aFormat)
            aSpec.StringLowLimit = GetFormattedValue(aSpec.LowLimit, aFormat)
            aSpec.StringLowSpec = GetFormattedValue(aSpec.LowSpec, aFormat)
            aSpec.StringLowDeviation = GetFormattedValue(aSpec.LowDeviation, aFormat)
            aSpec.StringTarget = GetFormattedValue(aSpec.Target, aFormat)
        End Sub
        ''' <summary>
        ''' CDec throws on NaN, infinity or values outside the Decimal range.
        ''' </summary>
        Private Function GetFormattedValue(ByVal aDouble As Double?, ByVal aFormat As String) As String
            If aDouble IsNot Nothing Then
                Return MyBase.ValueFormatter.FormatResult(CDec(aDouble), String.Empty, aFormat).StringValue
            Else
                Return Nothing
            End If
        End Function

#End Region

#Region "Save method"

#Region "Private Methods"

        ''' <summary>
        ''' Sequences are assigned first, so every new spec has one before it is matched. Each spec
        ''' is matched to the old grid and to the stored row by Sequence, and every matched old
        ''' entry is taken out of the old list. What remains afterwards is deleted. For example, old
        ''' sequences 1, 2, 3 and new 1, 3 leave 2, whose stored row is removed.
        ''' </summary>
        Private Sub Save(ByVal aNewParameterSpecSetGrid As PPSGGridFullDTO, ByVal aOldParameterSpecSetGrid As PPSGGridFullDTO, ByVal aParent As RndvIpIe, aLayoutDetails As List(Of LayoutDetailDTO))

            VerifyAndUpdateSequences(aParent, aNewParameterSpecSetGrid.SpecSet.ToList)
            For Each lSpecificationNew As ParameterPPSGFullDTO In aNewParameterSpecSetGrid.SpecSet
                If lSpecificationNew.IsNewEntity Then Continue For
                ' With duplicate sequences in the old grid, only the first match is used and
                ' removed.
                Dim lSpecificationOld = aOldParameterSpecSetGrid.SpecSet.FirstOrDefault(Function(aX) aX.Sequence = lSpecificationNew.Sequence)
                Dim lRndvIpIePs = MyBase.Session.Context.RndvIpIePs.FindFast(MyBase.Session.Context, aParent.IP, aParent.VERSION, aParent.IE, aParent.SEQ, lSpecificationNew.Sequence)
                If lSpecificationOld IsNot Nothing Then
                    aOldParameterSpecSetGrid.SpecSet.Remove(lSpecificationOld)
                End If
                ' Whether a spec is added or updated depends on the stored row, not on whether an
                ' old entry was found.
                AddOrUpdate(lSpecificationNew, lSpecificationOld, lRndvIpIePs, aParent, aParent.IP, aParent.VERSION, aParent.IE, aParent.SEQ, aLayoutDetails)

            Next

            ' Each leftover old spec is looked up by its sequence under the parent's keys; specs
            ' with no stored row are skipped.
            For Each lRemovedSpec In aOldParameterSpecSetGrid.SpecSet.Select(Function(lOldInfoField) New With {.lItemFromDatabase = MyBase.Session.Context.RndvIpIePs.FindFast(MyBase.Session.Context, aParent.IP, aParent.VERSION, aParent.IE, aParent.SEQ, lOldInfoField.Sequence), .lAttributes = lOldInfoField.Attributes})
                If lRemovedSpec.lItemFromDatabase IsNot Nothing Then
                    ' When the parent itself is marked Deleted, the row is marked Removed with an
                    ' audit description before it is removed.
                    If aParent.WHAT.Equals(What.Deleted.ToString()) Then
                        lRemovedSpec.lItemFromDatabase.WHAT = What.Removed.ToString()
                        lRemovedSpec.lItemFromDatabase.SetAuditWhatDescription(lRemovedSpec.lItemFromDatabase.WHAT, MyBase.Session, Nothing, GetShortDesc(lRemovedSpec.lItemFromDatabase))
                    End If
                    If lRemovedSpec.lAttributes IsNot Nothing AndAlso lRemovedSpec.lAttributes.Any Then
                        ' Passing the attributes as the old list with an empty new list makes
                        ' Update treat all of them as removed.
                        Attributes.Update(New List(Of AttributeDTO), lRemovedSpec.lAttributes.ToList(), lRemovedSpec.lItemFromDatabase)
                    End If
                    ' The row's dependent RndvIpIePsDa rows are removed before the row itself.
                    MyBase.Session.Context.RndvIpIePsDa.RemoveRange(lRemovedSpec.lItemFromDatabase.RndvIpIePsDa)
                    MyBase.Session.Context.RndvIpIePs.RemoveFast(MyBase.Session.Context, lRemovedSpec.lItemFromDatabase)

                End If
            Next

        End Sub

        Private Sub AddOrUpdate(ByVal aNewSpec As ParameterPPSGFullDTO, ByVal aOldSpec As ParameterPPSGFullDTO, ByVal aItemFromDb As RndvIpIePs, ByVal aParent As RndvIpIe, ByVal aInfoProfile As Decimal, ByVal aInfoProfileVersion As Decimal,
                                ByVal aInfoField As Decimal, aInfoFieldSequence As Decimal, aLayoutDetails As List(Of LayoutDetailDTO))
            If aItemFromDb Is Nothing Then

                AddSpec(aNewSpec, aParent, aLayoutDetails)
            Else
                UpdateSpec(aNewSpec, aOldSpec, aItemFromDb, aParent, aLayoutDetails)
            End If
        End Sub
        ''' <summary>
        ''' Stages a new row marked Inserted. An empty FREQ_TP throws a BusinessException with the
        ''' translated UndefinedFrequency message before anything is staged.
        ''' </summary>
        Private Sub AddSpec(ByVal aNewSpec As ParameterPPSGFullDTO, ByVal aParent As RndvIpIe, aLayoutDetails As List(Of LayoutDetailDTO))

            Dim lIpIePs = Assembler.Map(aNewSpec, aParent)

            Dim lFrequency = lIpIePs.FREQ_TP
            If lFrequency.Equals("") Then
                Throw New BusinessException(GetTranslatedException("UndefinedFrequency"))
            End If

            lIpIePs.WHAT = What.Inserted.ToString
            lIpIePs.SetAuditWhatDescription(lIpIePs.WHAT, MyBase.Session, Nothing, GetShortDesc(lIpIePs))
            lIpIePs.PR_VERSION = -1

            MyBase.Session.Context.RndvIpIePs.AddFast(MyBase.Session.Context, lIpIePs)
            If aNewSpec.Attributes IsNot Nothing AndAlso aNewSpec.Attributes.Any Then
                Dim lAttributes As List(Of AttributeDTO) = aNewSpec.Attributes.ToList
                ' Besides the primary parent keys, each attribute gets secondary keys: the field
                ' id, field version and the spec's sequence.
                For Each lAttribute As AttributeDTO In lAttributes
                    lAttribute.ParentId = lIpIePs.IP
                    lAttribute.ParentVersion = lIpIePs.VERSION
                    lAttribute.ParentNode = lIpIePs.IE_SEQ
                    lAttribute.SecondaryParentId = lIpIePs.IE
                    lAttribute.SecondaryParentVersion = lIpIePs.IE_VERSION
                    lAttribute.SecondaryParentSequence = aNewSpec.Sequence
                Next
                Attributes.Update(lAttributes, New List(Of AttributeDTO), lIpIePs)
            End If
            If aNewSpec.DynamicAttributes IsNot Nothing AndAlso aNewSpec.DynamicAttributes.Any Then
                DynamicAttributes.Update(aNewSpec.DynamicAttributes.ToList(), New List(Of DynamicAttributeDTO)(), lIpIePs, aLayoutDetails)
            End If
        End Sub
        ''' <summary>
        ''' The old state is the caller's old spec or, if none, one mapped from the stored row. If
        ''' it differs from the new spec, the comparison result is applied to a DTO of the stored
        ''' row and written back. PR_SEQ is one of the values rows are looked up by, so a changed
        ''' sequence is written as removal of the stored row plus addition of a copy with the new
        ''' values. For example, stored PR_SEQ 3 and new Sequence 5 stage a removal of row 3 and an
        ''' addition of row 5, both marked Edited.
        ''' </summary>
        Private Sub UpdateSpec(ByVal aNewSpec As ParameterPPSGFullDTO, ByVal aOldSpec As ParameterPPSGFullDTO, ByVal aItemFromDb As RndvIpIePs, ByVal aParent As RndvIpIe, aLayoutDetails As List(Of LayoutDetailDTO))

            Dim compareLogic As CompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(ParameterPPSGFullDTO))
            'Get rndv_pr from db
            Dim lRndvPr = New NavigableRndvIpIePs(MyBase.Session, aItemFromDb, True).RndvPr
            Dim lOldSpec As ParameterPPSGFullDTO
            If aOldSpec IsNot Nothing Then
                lOldSpec = aOldSpec
            Else
                lOldSpec = Assembler.Map(aItemFromDb, lRndvPr)
            End If

            ' The row that attributes attach to: the stored row, or the new copy after a sequence
            ' change.
            Dim lRndvIpIePsToCompare = aItemFromDb
            Dim lResult = compareLogic.Compare(aNewSpec, lOldSpec)

            If lResult.Differences.Any Then
                Dim lTempDTO = Assembler.Map(aItemFromDb, lRndvPr)
                lResult.SetObjectDifferenceOnly(lTempDTO)

                If lTempDTO.Sequence <> aItemFromDb.PR_SEQ Then

                    Dim lOldRndvIpIePs = Assembler.Copy(aItemFromDb)
                    aItemFromDb.WHAT = What.Edited.ToString()
                    aItemFromDb.SetAuditWhatDescription(aItemFromDb.WHAT, MyBase.Session, Nothing, GetShortDesc(aItemFromDb))
                    MyBase.Session.Context.RndvIpIePs.RemoveFast(MyBase.Session.Context, aItemFromDb)

                    Assembler.Map(lTempDTO, aParent, lOldRndvIpIePs)
                    lOldRndvIpIePs.PR_VERSION = -1
                    lOldRndvIpIePs.WHAT = What.Edited.ToString()
                    lOldRndvIpIePs.SetAuditWhatDescription(lOldRndvIpIePs.WHAT, MyBase.Session, Nothing, GetShortDesc(lOldRndvIpIePs))
                    MyBase.Session.Context.RndvIpIePs.AddFast(MyBase.Session.Context, lOldRndvIpIePs)

                    lRndvIpIePsToCompare = lOldRndvIpIePs

                Else

                    ' Same sequence: the tracked row is updated in place and PR_VERSION set to -1.
                    Assembler.Map(lTempDTO, aParent, aItemFromDb)
                    aItemFromDb.PR_VERSION = -1

                End If
            End If

            If aNewSpec.Attributes IsNot Nothing AndAlso aNewSpec.Attributes.Any Then
                Dim lAttributes As List(Of AttributeDTO) = aNewSpec.Attributes.ToList
                For Each lAttribute As AttributeDTO In lAttributes
                    ' Parent keys come from that row, so after a sequence change the secondary
                    ' sequence is the new PR_SEQ.
                    lAttribute.ParentId = lRndvIpIePsToCompare.IP
                    lAttribute.ParentVersion = lRndvIpIePsToCompare.VERSION
                    lAttribute.ParentNode = lRndvIpIePsToCompare.IE_SEQ
                    lAttribute.SecondaryParentId = lRndvIpIePsToCompare.IE
                    lAttribute.SecondaryParentVersion = lRndvIpIePsToCompare.IE_VERSION
                    lAttribute.SecondaryParentSequence = lRndvIpIePsToCompare.PR_SEQ
                Next
            End If

            ' Attribute changes are written only when the caller supplied an old spec; with old
            ' state read from the database, the loop above only sets the DTOs' keys.
            If aOldSpec IsNot Nothing Then
                Attributes.Update(If(aNewSpec.Attributes IsNot Nothing, aNewSpec.Attributes.ToList, New List(Of AttributeDTO)), If(aOldSpec.Attributes IsNot Nothing, aOldSpec.Attributes.ToList, New List(Of AttributeDTO)), lRndvIpIePsToCompare)
            End If


            If aNewSpec IsNot Nothing AndAlso aNewSpec.DynamicAttributes IsNot Nothing AndAlso aNewSpec.DynamicAttributes.Any Then
                ' Without an old spec or old dynamic attributes, every new dynamic attribute is
                ' passed as added.
                DynamicAttributes.Update(aNewSpec.DynamicAttributes.ToList(), If(aOldSpec Is Nothing OrElse aOldSpec.DynamicAttributes Is Nothing, New List(Of DynamicAttributeDTO)(), aOldSpec.DynamicAttributes.ToList), lRndvIpIePsToCompare, aLayoutDetails)
            End If

            ' Mark as 'edited' item from database
            aItemFromDb.WHAT = What.Edited.ToString()
            ' Runs whether or not differences were found, so every matched row gets WHAT Edited
            ' and a new audit description.
            aItemFromDb.SetAuditWhatDescription(aItemFromDb.WHAT, MyBase.Session, Nothing, GetShortDesc(aItemFromDb))
        End Sub

        ''' <summary>
        ''' Specs whose Sequence is below 1 get successive numbers above the highest stored PR_SEQ
        ''' for the parent's profile, version and field sequence. For example, stored maximum 4 and
        ''' sequences 1, 0, -1 become 1, 5, 6. With no stored rows numbering starts at 1. Only the
        ''' database is queried, so rows staged in this session are not counted.
        ''' </summary>
        Private Sub VerifyAndUpdateSequences(ByVal aParent As RndvIpIe, ByVal aItems As List(Of ParameterPPSGFullDTO))
            Dim lMaxSeq As Decimal = 0
            ' Checking Any first keeps Max from running over an empty set.
            If MyBase.Session.Context.RndvIpIePs.Where(Function(x) x.IP = aParent.IP AndAlso x.VERSION = aParent.VERSION AndAlso x.IE_SEQ = aParent.SEQ).Any Then
                lMaxSeq = MyBase.Session.Context.RndvIpIePs.Where(Function(x) x.IP = aParent.IP AndAlso x.VERSION = aParent.VERSION AndAlso x.IE_SEQ = aParent.SEQ).Max(Function(x) x.PR_SEQ)
            End If

            For i = 0 To aItems.Count - 1
                Dim lItem As ParameterPPSGFullDTO = aItems(i)
                If lItem.Sequence < 1 Then
                    lMaxSeq = lMaxSeq + 1
                    lItem.Sequence = lMaxSeq
                End If
            Next

        End Sub

        ''' <summary>
        ''' Duplicates are dropped before translation, so {kg, g, kg} yields the translations of kg
        ''' and g in that order.
        ''' </summary>
        Private Function GetTranslatedUnits(aUnits As List(Of String)) As List(Of String)
            Dim lResult As New List(Of String)
            For Each lUnit As String In aUnits.Distinct
                Dim lTranslatedUnit = UnitPropertyHandler.GetTranslatedUnit(lUnit)
                lResult.Add(lTranslatedUnit)
            Next
            Return lResult
        End Function

#End Region

#End Region

    End Class

End Namespace
