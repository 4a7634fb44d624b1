' Implements the shared logic for a grid of parameter specifications (PPSG) attached to an info
' field, with the entity-specific steps left abstract for subclasses. Create adds the grid's
' layout, reads that layout's columns, derives and stores the attributes, and then builds rows
' from either the info profile's linked spec sets or the info field definition. Update pairs each
' existing row of the new grid with the old row of the same Sequence and writes it. Old rows left
' unpaired are deleted. Cell column types carry attribute ids as "AU_<id>" or "DA_<id>_<order>",
' and the helpers below build and parse them. Lazily created helpers share the object's Session.
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.EF.Extensions
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.InfoField
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.ModelAssemblers
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF

Namespace Base

    Partial Public MustInherit Class PPSGInfoFieldBase(Of TIi As IInfoFieldEntity, TIiLy As IPPSGLayoutTable, TIiAu As IAttributeEntityBase, TIiPpsgRow As IPPSGEntity, TIiPpsgRowStub As Stubs.IPpsgRowStub)
        Inherits BusinessObject

#Region "Constructors"

        ''' <summary>
        ''' The session given here is the one every lazily built helper below is bound to.
        ''' </summary>
        Public Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

#End Region

#Region "Members of the info field type"

        ''' <summary>
        ''' The column type of a cell holding an attribute is AU_PREFIX followed by the attribute id;
        ''' of a cell holding a dynamic attribute, DA_PREFIX, the attribute id, "_" and its order number.
        ''' </summary>
        Protected Const AU_PREFIX As String = "AU_"
        ''' <summary>
        ''' A dynamic column type has three "_"-separated parts, for example "DA_12_3". The parsing
        ''' helpers read the id from the second part and the order number from the last.
        ''' </summary>
        Protected Const DA_PREFIX As String = "DA_"

        ''' <summary>
        ''' The layout columns of the grid of one info field of an entity.
        ''' </summary>
        Public MustOverride Function GetPpsgLayoutFields(aEntityId As Decimal, aEntityVersion As Decimal?, aIcNode As Decimal, aIiNode As Decimal) As List(Of PPSGLayoutColumnDTO)

        ''' <summary>
        ''' Create calls this first; the LY and LY_VERSION of the returned layout select the columns
        ''' used for attributes and rows.
        ''' </summary>
        Protected MustOverride Function AddPpsgLayout(aInfoField As TIi) As TIiLy

        ''' <summary>
        ''' Create passes the result straight to AddAttributes, so together these turn layout
        ''' columns into stored attribute entities.
        ''' </summary>
        Friend MustOverride Function GetAttributesFromLayoutFields(aInfoField As TIi, aLayoutFields As List(Of PPSGLayoutColumnDTO)) As List(Of TIiAu)

        Protected MustOverride Sub AddAttributes(aAttributeList As List(Of TIiAu))

        ''' <summary>
        ''' Creates the grid rows from the parameter specifications the info profile links to the field.
        ''' </summary>
        Protected MustOverride Sub CreateSpecSetBasedOnLink(aInfoField As TIi, aSpecSets As IQueryable(Of RndvIpIePs), aLayoutFields As List(Of PPSGLayoutColumnDTO), aPpPrs As List(Of RndvPpPr))

        ''' <summary>
        ''' Creates the grid rows from the specifications of the info field definition.
        ''' </summary>
        Protected MustOverride Sub CreateSpecBasedOnInfoFieldDefinition(aSpecs As List(Of ParameterPPSGFullDTO), aLayoutFields As List(Of PPSGLayoutColumnDTO), aInfoField As TIi, aParamSequence As Integer)

        ''' <summary>
        ''' Update calls this before reading layout columns or matching rows, because matching
        ''' between the new and old grids is done by Sequence.
        ''' </summary>
        Protected MustOverride Sub VerifyAndUpdateSequences(aParent As InfoFieldDTO, aItems As List(Of ParameterPPSGFullDTO))

        ''' <summary>
        ''' Update passes only the old rows that no new row matched by Sequence, together with the
        ''' update row history setter; the Boolean is ORed into Update's result.
        ''' </summary>
        Public MustOverride Function DeletePpsgRows(specList As List(Of ParameterPPSGFullDTO), aParent As InfoFieldDTO, aHistorySetter As IHistorySetter) As Boolean

        Protected MustOverride Function CreateOrUpdatePpsgRow(aPpsgRowStub As TIiPpsgRowStub, aPpsgRowAttributes As List(Of PPSGAttributeStub), aLayoutFields As List(Of PPSGLayoutColumnDTO), aRowHistorySetter As IHistorySetter) As CreateOrUpdateRowResult(Of TIiPpsgRow)

        ''' <summary>
        ''' Update calls this once per row that is not new, whether or not an old row matched. A
        ''' True result makes Update return True.
        ''' </summary>
        Protected MustOverride Function AddOrUpdatePpsgRow(aNewSpec As ParameterPPSGFullDTO, aParent As InfoFieldDTO, aLayoutColumns As List(Of PPSGLayoutColumnDTO), aRowHistorySetter As IHistorySetter, Optional aLayoutDetails As List(Of LayoutDetailDTO) = Nothing) As Boolean

        ''' <summary>
        ''' The values that describe a grid row in the history.
        ''' </summary>
        Protected MustOverride Function GetWhatAdditionalProperties(aRq As Decimal, aIc As Decimal, aIcNode As Decimal, aIiNode As Decimal, aPrSequence As Decimal, Optional aVersion As Decimal? = Nothing, Optional aLySequence As Decimal? = Nothing) As Dictionary(Of String, Object)

#End Region

#Region "Properties"

        ' ReSharper disable once InconsistentNaming
        Private mAttributes As InfoFieldParameterSpecSetAttributes = Nothing
        ' ReSharper disable once InconsistentNaming
        Private mAttributeValueList As EF.Attribute.AttributeValueList
        ' ReSharper disable once InconsistentNaming
        Private mNewRowHistorySetter As NewPpsgRowHistorySetter
        ' ReSharper disable once InconsistentNaming
        Private mUpdateRowHistorySetter As UpdatePpsgRowHistorySetter
        ' ReSharper disable once InconsistentNaming
        Private mNewCellHistorySetter As NewPpsgCellHistorySetter
        ' ReSharper disable once InconsistentNaming
        Private mUpdateCellHistorySetter As UpdatePpsgCellHistorySetter
        ' ReSharper disable once InconsistentNaming
        Private _mParameterAttributeAssembler As ParameterAttributeAssembler = Nothing

        Private mInfoFieldDefPPSG As InfoFieldParameterSpecSet

        ''' <summary>
        ''' Built once per instance from the PpsgValueFields names. HashSet uses its default
        ''' comparer, so IsValueField is case-sensitive: "HighLimit" matches and "highlimit" does
        ''' not, unlike SetPropertyValue, which lowercases before comparing.
        ''' </summary>
        Private mValueFieldHash As HashSet(Of String) = New HashSet(Of String)([Enum].GetNames(GetType(PpsgValueFields)))

        ''' <summary>
        ''' This and the following properties create their helper on first access and reuse that
        ''' instance for the rest of this object's life. Those that take Session stay bound to it.
        ''' </summary>
        Private ReadOnly Property AttributeValueList As EF.Attribute.AttributeValueList
            Get

                If mAttributeValueList Is Nothing Then

                    mAttributeValueList = New EF.Attribute.AttributeValueList(Session)

                End If

                Return mAttributeValueList

            End Get
        End Property

        Private ReadOnly Property InfoFieldDefPPSG As InfoFieldParameterSpecSet
            Get

                If mInfoFieldDefPPSG Is Nothing Then

                    mInfoFieldDefPPSG = New InfoFieldParameterSpecSet(Session)

                End If

                Return mInfoFieldDefPPSG
            End Get
        End Property

        Private ReadOnly Property Attributes As InfoFieldParameterSpecSetAttributes
            Get

                If mAttributes Is Nothing Then

                    mAttributes = New InfoFieldParameterSpecSetAttributes(Session)

                End If

                Return mAttributes

            End Get
        End Property

        ''' <summary>
        ''' Unlike the other setters, it is built without the session.
        ''' </summary>
        Protected ReadOnly Property NewRowHistorySetter As NewPpsgRowHistorySetter
            Get

                If mNewRowHistorySetter Is Nothing Then

                    mNewRowHistorySetter = New NewPpsgRowHistorySetter()

                End If

                Return mNewRowHistorySetter

            End Get
        End Property

        ''' <summary>
        ''' Update uses this single instance for both the rows it rewrites and the rows it deletes.
        ''' </summary>
        Private ReadOnly Property UpdateRowHistorySetter As UpdatePpsgRowHistorySetter
            Get

                If mUpdateRowHistorySetter Is Nothing Then

                    mUpdateRowHistorySetter = New UpdatePpsgRowHistorySetter(Session)

                End If

                Return mUpdateRowHistorySetter

            End Get
        End Property

        Protected ReadOnly Property NewCellHistorySetter As NewPpsgCellHistorySetter
            Get

                If mNewCellHistorySetter Is Nothing Then

                    mNewCellHistorySetter = New NewPpsgCellHistorySetter(Session)

                End If

                Return mNewCellHistorySetter

            End Get
        End Property

        Protected ReadOnly Property UpdateCellHistorySetter As UpdatePpsgCellHistorySetter
            Get

                If mUpdateCellHistorySetter Is Nothing Then

                    mUpdateCellHistorySetter = New UpdatePpsgCellHistorySetter(Session)

                End If

                Return mUpdateCellHistorySetter

            End Get
        End Property

        Protected ReadOnly Property ParameterAttributeAssembler As ParameterAttributeAssembler

            Get

                If _mParameterAttributeAssembler Is Nothing Then

                    _mParameterAttributeAssembler = New ParameterAttributeAssembler
                End If

                Return _mParameterAttributeAssembler

            End Get

        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' Layout, attributes and rows must be created in this order, because rows are built
        ''' against the columns read from the layout just added.
        ''' </summary>
        Friend Overridable Sub Create(aInfoProfileInfoField As RndvIpIe, aInfoField As TIi)
            ' This is deferred IQueryable work. It runs at the Any check and again wherever
            ' CreateSpecSetBasedOnLink enumerates it. It selects the spec sets linked to this
            ' profile entry by profile, version, info field and entry sequence.
            Dim tConfigSpecSetList = Session.Context.RndvIpIePs.Where(Function(x) x.IP = aInfoProfileInfoField.IP AndAlso x.VERSION = aInfoProfileInfoField.VERSION AndAlso x.IE = aInfoProfileInfoField.IE AndAlso x.IE_SEQ = aInfoProfileInfoField.SEQ)

            Dim tPpsgLayout As TIiLy = AddPpsgLayout(aInfoField)

            Dim tLayoutFields As List(Of PPSGLayoutColumnDTO) = GetLayoutFields(tPpsgLayout.LY, tPpsgLayout.LY_VERSION)

            Dim tAttributes = GetAttributesFromLayoutFields(aInfoField, tLayoutFields)

            AddAttributes(tAttributes)

            ' Any linked spec set decides the source: with links, rows follow the profile
            ' configuration; without links, they follow the info field definition.
            If tConfigSpecSetList.Any Then

                ' Create spec set based on link info field definition spec set
                Dim lLinkPpsgInftoSpecSets = InfoFieldDefPPSG.GetPpPrsOfParameterGroup(Session.Context.RndvIePp.FirstOrDefault(Function(x) x.IE = aInfoField.II AndAlso x.IE_VERSION = aInfoField.IE_VERSION.Value))
                ' The parameter rows passed along come from the first definition row whose IE and
                ' IE_VERSION match the info field. IE_VERSION.Value throws if the info field has
                ' no version.
                CreateSpecSetBasedOnLink(aInfoField, tConfigSpecSetList, tLayoutFields, lLinkPpsgInftoSpecSets)

            Else
                ' Create spec set based on info field definition spec set
                Dim tSpecSetList = InfoFieldDefPPSG.GetAssignableSpecsGrid(aInfoField.II, aInfoField.IE_VERSION.Value, 0, 0, 0).SpecSet.ToList()
                ' Rows built from the definition are numbered starting at 1.
                CreateSpecBasedOnInfoFieldDefinition(tSpecSetList, tLayoutFields, aInfoField, 1)
            End If

        End Sub

        ''' <summary>
        ''' Returns True if any row write or deletion reported a change. It consumes
        ''' aOldParameterSpecSetGrid.SpecSet by removing matched rows from it.
        ''' </summary>
        Friend Overridable Function Update(aNewParameterSpecSetGrid As PPSGGridFullDTO, aOldParameterSpecSetGrid As PPSGGridFullDTO, aParent As InfoFieldDTO) As Boolean

            ' With no new grid, nothing is verified, written or deleted.
            If aNewParameterSpecSetGrid Is Nothing Then
                Return False
            End If

            VerifyAndUpdateSequences(aParent, aNewParameterSpecSetGrid.SpecSet.ToList())

            Dim tAddOrUpdateResult As Boolean = False

            ' A missing parent version becomes 0 through GetValueOrDefault. ParentId and both node
            ' numbers use .Value and throw if they are empty.
            Dim tLayoutFields As List(Of PPSGLayoutColumnDTO) = GetPpsgLayoutFields(aParent.ParentId.Value, aParent.ParentVersion.GetValueOrDefault(), aParent.InfoCardNodeNumber.Value, aParent.InfoFieldNodeNumber.Value)

            For Each lParameterSpecSet In aNewParameterSpecSetGrid.SpecSet

                ' Rows flagged as new are skipped entirely: they are neither written nor matched
                ' against old rows here.
                If lParameterSpecSet.IsNewEntity = True Then
                    Continue For
                End If

                ' Only the first old row with the same Sequence is paired; a duplicate Sequence in
                ' the old grid is left behind.
                Dim lOldIpPpsgSpecSet = aOldParameterSpecSetGrid.SpecSet.FirstOrDefault(Function(aX) aX.Sequence = lParameterSpecSet.Sequence)

                ' Remove assigned ipppsg from list.
                If lOldIpPpsgSpecSet IsNot Nothing Then
                    ' Removing the match leaves the old list holding only rows absent from the new
                    ' grid. For example, old sequences 1, 2, 3 against new rows 1 and 3 leave 2,
                    ' which DeletePpsgRows then receives.
                    aOldParameterSpecSetGrid.SpecSet.Remove(lOldIpPpsgSpecSet)
                End If

                ' LayoutDetails is copied into a new list on each pass, and each row gets the same
                ' layout columns.
                Dim lParameterSpecSetResult As Boolean = AddOrUpdatePpsgRow(lParameterSpecSet, aParent, tLayoutFields, UpdateRowHistorySetter, aNewParameterSpecSetGrid.LayoutDetails.ToList())

                ' The call has already run on the line above, so OrElse never skips a row; it only
                ' accumulates whether any change occurred.
                tAddOrUpdateResult = tAddOrUpdateResult OrElse lParameterSpecSetResult
            Next

            ' Runs after the loop so that it sees only unmatched old rows.
            Dim tDeleteResult As Boolean = DeletePpsgRows(aOldParameterSpecSetGrid.SpecSet.ToList(), aParent, UpdateRowHistorySetter)

            Return tAddOrUpdateResult OrElse tDeleteResult

        End Function

        ''' <summary>
        ''' Copies one stored cell into the DTO by its column type, compared in lowercase against
        ''' the lowercased enum names. Numeric fields also receive a string formatted with the
        ''' item's Format, or Nothing when the value is empty. ValueS takes the text value VALUE_S
        ''' and gets no formatted copy. Column types that match no case, such as AU_ and DA_
        ''' columns, are ignored.
        ''' </summary>
        Public Sub SetPropertyValue(ByVal aItem As ParameterPPSGFullDTO, ByVal aCell As IPPSGCellEntity)

            Dim tColType = aCell.COL_TP.ToLower
            Select Case tColType
                Case PpsgValueFields.HighDeviation.ToString.ToLower
                    aItem.HighDeviation = aCell.VALUE
                    aItem.StringHighDeviation = GetFormattedValue(aCell.VALUE, aItem.Format)
                Case PpsgValueFields.HighLimit.ToString.ToLower
                    aItem.HighLimit = aCell.VALUE
                    aItem.StringHighLimit = GetFormattedValue(aCell.VALUE, aItem.Format)
                Case PpsgValueFields.HighSpec.ToString.ToLower
                    aItem.HighSpec = aCell.VALUE
                    aItem.StringHighSpec = GetFormattedValue(aCell.VALUE, aItem.Format)
                Case PpsgValueFields.LowDeviation.ToString.ToLower
                    aItem.LowDeviation = aCell.VALUE
                    aItem.StringLowDeviation = GetFormattedValue(aCell.VALUE, aItem.Format)
                Case PpsgValueFields.LowLimit.ToString.ToLower
                    aItem.LowLimit = aCell.VALUE
                    aItem.StringLowLimit = GetFormattedValue(aCell.VALUE, aItem.Format)
                Case PpsgValueFields.LowSpec.ToString.ToLower
                    aItem.LowSpec = aCell.VALUE
                    aItem.StringLowSpec = GetFormattedValue(aCell.VALUE, aItem.Format)
                Case PpsgValueFields.Target.ToString.ToLower
                    aItem.Target = aCell.VALUE
                    aItem.StringTarget = GetFormattedValue(aCell.VALUE, aItem.Format)
                Case PpsgValueFields.ValueS.ToString.ToLower
                    aItem.ValueS = aCell.VALUE_S
            End Select

        End Sub

        ''' <summary>
        ''' Same case-insensitive dispatch for a row stub, limited to the seven numeric fields: a
        ''' ValueS column type, or any other type, leaves the stub unchanged.
        ''' </summary>
        Public Sub SetPropertyValue(ByVal aItem As PpsgRowStub, ByVal aColType As String, ByVal aValue As Double?)

            Dim tColType = aColType.ToLower
            Select Case tColType
                Case PpsgValueFields.HighDeviation.ToString.ToLower
                    aItem.HIGH_DEV = aValue
                Case PpsgValueFields.HighLimit.ToString.ToLower
                    aItem.HIGH_LIMIT = aValue
                Case PpsgValueFields.HighSpec.ToString.ToLower
                    aItem.HIGH_SPEC = aValue
                Case PpsgValueFields.LowDeviation.ToString.ToLower
                    aItem.LOW_DEV = aValue
                Case PpsgValueFields.LowLimit.ToString.ToLower
                    aItem.LOW_LIMIT = aValue
                Case PpsgValueFields.LowSpec.ToString.ToLower
                    aItem.LOW_SPEC = aValue
                Case PpsgValueFields.Target.ToString.ToLower
                    aItem.TARGET = aValue
            End Select

        End Sub

        ''' <summary>
        ''' Asks VersionValidator for the active or default version of the layout, with
        ''' aPrefLyVersion as the preferred version, and returns only its version number.
        ''' </summary>
        Protected Function GetActiveLayoutVersion(aLy As Decimal, aPrefLyVersion As Decimal) As Decimal
            Dim tLayout = VersionValidator.TryGetActiveOrDefaultVersion(Of RndvLy)(aLy, aPrefLyVersion, True)

            Return tLayout.Version
        End Function

        ''' <summary>
        ''' Uses Contains, not StartsWith, so the prefix is matched anywhere in the column type.
        ''' </summary>
        Protected Function IsAttributeField(lField As IPPSGCellEntity) As Boolean
            Return lField.COL_TP.Contains(AU_PREFIX)
        End Function

        Protected Function IsDynamicAttributeField(lField As IPPSGCellEntity) As Boolean
            Return lField.COL_TP.Contains(DA_PREFIX)
        End Function

        ''' <summary>
        ''' Loads the attribute definition, then looks for its cell by exact, case-sensitive column
        ''' type. For example, AU 42 gives "AU_42". Value takes the cell's text VALUE_S,
        ''' OriginalValue takes the numeric VALUE as a string, and Sequence takes the cell's layout
        ''' sequence. With no such cell, the values are empty strings and Sequence is 0.
        ''' </summary>
        Protected Function GetAttributeFromCell(aCells As IEnumerable(Of IPPSGCellEntity), aPossiblePpsgAttribute As TIiAu, Optional aDownloadValueList As Boolean = True) As AttributeDTO
            Dim tAttribute As AttributeDTO = Attributes.GetAttribute(aPossiblePpsgAttribute.AU, aPossiblePpsgAttribute.AU_VERSION, aDownloadValueList)
            Dim tColType As String = GetAttributeColumnType(aPossiblePpsgAttribute.AU)
            If aCells.Any(Function(x) x.COL_TP.Equals(tColType)) Then
                Dim tCell As IPPSGCellEntity = aCells.First(Function(x) x.COL_TP.Equals(tColType))
                tAttribute.Value = tCell.VALUE_S
                tAttribute.OriginalValue = tCell.VALUE.ToString()
                tAttribute.Sequence = tCell.LY_SEQ
            Else
                tAttribute.Value = String.Empty
                tAttribute.OriginalValue = String.Empty
                tAttribute.Sequence = 0
            End If

            Return tAttribute
        End Function

        ''' <summary>
        ''' For "DA_12_3", splitting on "_" gives {"DA", "12", "3"}, so the order number is 3.
        ''' Decimal.Parse throws if the last part is not numeric.
        ''' </summary>
        Protected Function GetDynamicAttributeOrderNumber(lField As IPPSGCellEntity) As Decimal
            Return Decimal.Parse(lField.COL_TP.Split("_"c).Last)
        End Function

        ''' <summary>
        ''' For "DA_12_3", index 1 gives the attribute id 12.
        ''' </summary>
        Protected Function GetDynamicAttributeId(lField As IPPSGCellEntity) As Decimal
            Return Decimal.Parse(lField.COL_TP.Split("_"c)(1))
        End Function

        Public Function GetAttributeColumnType(aAu As Decimal) As String
            Return String.Format("{0}{1}", AU_PREFIX, aAu)
        End Function

        ''' <summary>
        ''' Inverse of the two parsers above: (12, 3) gives "DA_12_3".
        ''' </summary>
        Public Function GetDynamicAttributeColumnType(aAu As Decimal, aSeq As Decimal) As String
            Return String.Format("{0}{1}_{2}", DA_PREFIX, aAu, aSeq)
        End Function

        ''' <summary>
        ''' Reads every detail row of that layout version, in the order the query returns them. The
        ''' display title is read by property name from DISP_TITLE_MAIN.
        ''' </summary>
        Public Function GetLayoutFields(aLayoutId As Decimal, aLayoutVersion As Decimal) As List(Of PPSGLayoutColumnDTO)
            Dim tLayoutDetails As List(Of RndvLyDetails) = Session.Context.RndvLyDetails.Where(Function(x) x.LY = aLayoutId AndAlso x.VERSION = aLayoutVersion).ToList()

            Return tLayoutDetails.Select(Function(x) New PPSGLayoutColumnDTO With {
                                             .DISPLAY_TITLE = x.GetValueByPropertyName("DISP_TITLE_MAIN"),
                                             .COL_TP = x.COL_TP,
                                             .SEQ = x.SEQ,
                                             .LY = x.LY,
                                             .LY_VERSION = x.VERSION}).ToList()
        End Function

        ''' <summary>
        ''' Returns only the dynamic attributes found, not aAttributeList merged with them. It
        ''' returns an empty list when the grid or its layout details are missing. InfoCardVersion
        ''' and ParameterDefinition use .Value and throw if they are empty.
        ''' </summary>
        Public Function AddDynamicAttributesToList(aPpsgGrid As PPSGGridFullDTO, aParameter As ParameterPPSGFullDTO, aAttributeList As List(Of AttributeDTO), aCells As IEnumerable(Of IPPSGCellEntity)) As List(Of AttributeDTO)
            Dim tResultList As New List(Of AttributeDTO)

            If aPpsgGrid Is Nothing OrElse aPpsgGrid.LayoutDetails Is Nothing Then
                Return tResultList
            End If

            For Each layout As LayoutDetailDTO In aPpsgGrid.LayoutDetails
                If DynamicAttributeUtils.IsDynamicAttributeColumn(layout) Then
                    Dim lOrderNumber = DynamicAttributeUtils.GetDynamicAttributeOrderNumber(layout)
                    ' The linked spec sets are queried again for every dynamic column, although
                    ' the arguments do not change between columns.
                    Dim lSpecSets = DynamicAttributeUtils.GetConfigSpecSetsOfInfofield(Session, aPpsgGrid.InfoCard, aPpsgGrid.InfoCardVersion.Value, aPpsgGrid.InfoField)
                    ' Finds the attribute ids that the spec sets assign to this parameter
                    ' definition and row sequence for this layout column and order number.
                    Dim lIds = DynamicAttributeUtils.GetDynamicAttributeIdsForParameter(lSpecSets, aParameter.ParameterDefinition.Value, aParameter.Sequence, layout.Layout, lOrderNumber)

                    tResultList.AddRange(GetDynamicAttributes(lIds, aAttributeList, layout, aParameter.ParameterDefinition, aCells))
                End If
            Next

            Return tResultList
        End Function

        ''' <summary>
        ''' Ids already present in aAttributeList are skipped. Ids returned here are not checked
        ''' against each other, so an id repeated in aDAIds is added twice.
        ''' </summary>
        Public Function GetDynamicAttributes(aDAIds As List(Of Decimal), aAttributeList As List(Of AttributeDTO), aLayout As LayoutDetailDTO, aParameterId As Decimal?, aCells As IEnumerable(Of IPPSGCellEntity)) As List(Of AttributeDTO)
            Dim tList As New List(Of AttributeDTO)
            For Each lId In aDAIds
                If Not IsAttributeInList(aAttributeList, lId) Then
                    ' Takes the highest VERSION of the attribute through the descending order and
                    ' FirstOrDefault.
                    Dim tAu = Session.Context.RndvAu.Where(Function(lAu) lAu.AU = lId).Select(Function(lAu) lAu).OrderByDescending(Function(lAu) lAu.VERSION).FirstOrDefault

                    Dim tResult = New AttributeDTO
                    Common.CustomMapper.Map(tAu, tResult)
                    ' CommentRequired keeps its mapped value only under the GMP license; otherwise
                    ' it is forced to Undefined.
                    tResult.CommentRequired = If(Session.Licenses.RnDSuiteGMP, tResult.CommentRequired, NullableBool.Undefined)
                    tResult.ValueList = AttributeValueList.FillValueList(tAu, tResult.ValueListType, Nothing, tAu.FORMAT)
                    ' The SQL statement is loaded only for SQL value lists; other list types leave
                    ' SqlValue as Nothing.
                    tResult.SqlValue = If(tResult.ValueListType = ValueListType.Sql, AttributeValueList.GetSqlStatement(tAu), Nothing)

                    ' The layout column's sequence becomes the attribute's Sequence, which is the
                    ' key the next call uses to find the cell.
                    tResult.Sequence = aLayout.Sequence
                    SetDynamicAttributeValueFromCell(tResult, aCells)

                    tList.Add(tResult)
                End If
            Next

            Return tList
        End Function

        ''' <summary>
        ''' Matches the cell by LY_SEQ against the DTO's Sequence, not by column type. It takes the
        ''' first match and sets empty strings when none exists.
        ''' </summary>
        Public Sub SetDynamicAttributeValueFromCell(ByVal lAttributeDto As AttributeDTO, aCells As IEnumerable(Of IPPSGCellEntity))
            If aCells.Any(Function(x) x.LY_SEQ = lAttributeDto.Sequence) Then
                Dim tCell As IPPSGCellEntity = aCells.First(Function(x) x.LY_SEQ = lAttributeDto.Sequence)
                lAttributeDto.Value = tCell.VALUE_S
                lAttributeDto.OriginalValue = tCell.VALUE.ToString()
            Else
                lAttributeDto.Value = String.Empty
                lAttributeDto.OriginalValue = String.Empty
            End If
        End Sub

        ''' <summary>
        ''' Matches on ID alone, so any version of the attribute counts as present.
        ''' </summary>
        Public Function IsAttributeInList(aList As List(Of AttributeDTO), aId As Decimal) As Boolean
            Return aList.FirstOrDefault(Function(x) x.ID = aId) IsNot Nothing
        End Function

        Public Function IsValueField(fieldName As String) As Boolean
            Return mValueFieldHash.Contains(fieldName)
        End Function

        ''' <summary>
        ''' True only when FORMAT's first character maps to Format.Integer and VALUE_S is empty or
        ''' contains at least one "#". The regex searches anywhere in the string, so "1#" also
        ''' qualifies. An empty FORMAT returns False before Substring could fail.
        ''' </summary>
        Protected Function HasSpecialIntegerFormat(aPpsgAttributeStub As PPSGAttributeStub) As Boolean
            If String.IsNullOrEmpty(aPpsgAttributeStub.FORMAT) Then
                Return False
            End If

            Dim tFirstCharOfFormat As String = aPpsgAttributeStub.FORMAT.Substring(0, 1)
            Dim tFormat As Format = ConversionFunctions.ConvertFormat(tFirstCharOfFormat)

            If tFormat <> Format.Integer Then
                Return False
            End If

            Return String.IsNullOrEmpty(aPpsgAttributeStub.VALUE_S) OrElse New Text.RegularExpressions.Regex("#+").Match(aPpsgAttributeStub.VALUE_S).Success

        End Function

        ''' <summary>
        ''' True only when FORMAT's first character maps to Format.Significance and VALUE_S has
        ''' text.
        ''' </summary>
        Protected Function HasSignificanceFormat(aPpsgAttributeStub As PPSGAttributeStub) As Boolean
            If String.IsNullOrEmpty(aPpsgAttributeStub.FORMAT) Then
                Return False
            End If

            Dim tFirstCharOfFormat As String = aPpsgAttributeStub.FORMAT.Substring(0, 1)
            Dim tFormat As Format = ConversionFunctions.ConvertFormat(tFirstCharOfFormat)

            If tFormat <> Format.Significance Then
                Return False
            End If

            Return Not String.IsNullOrEmpty(aPpsgAttributeStub.VALUE_S)

        End Function

        ''' <summary>
        ''' The Double is converted to Decimal before formatting. Convert.ToDecimal throws
        ''' OverflowException for NaN, infinities or magnitudes beyond Decimal's range. An empty
        ''' value yields Nothing rather than an empty string.
        ''' </summary>
        Private Function GetFormattedValue(aDouble As Double?, aFormat As String) As String
            If aDouble.HasValue Then
                Return ValueFormatter.FormatResult(Convert.ToDecimal(aDouble.Value), String.Empty, aFormat).StringValue
            Else
                Return Nothing
            End If
        End Function

#End Region

    End Class

End Namespace
