' Serves layout data for one session: layout headers and column details read from the context
' views, and per-layout-type metadata taken from a configuration object that
' LayoutConfigurationFactory builds. Most query methods return deferred IQueryable results built
' over Session.Context, so filtering, ordering and paging run only when the caller enumerates
' them. The metadata methods share one pattern: get the configuration for the type, test whether
' its runtime type implements the needed capability interface, then either delegate to it or throw
' a BusinessException with a translated message naming the type. Several Friend methods are
' reached through private interface implementations that forward their arguments unchanged.
Imports PostSharp.Patterns.Diagnostics
Imports PostSharp.Aspects
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.Interfaces.Layout
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF

Namespace Layout

    Partial Public Class Layouts
        Inherits SessionObject
        Implements RnD.BusinessLayer.Interfaces.Layout.ILayouts

        ''' <summary>
        ''' Backing field for the Layout property; it stays Nothing until GetFull first needs it.
        ''' </summary>
        Private mLayout As Layout

        Public Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Creates the Layout helper on first access with this object's session and reuses that
        ''' instance afterwards, so every GetFull call on this object shares one helper.
        ''' </summary>
        Private ReadOnly Property Layout As Layout
            Get
                If mLayout Is Nothing Then
                    mLayout = New Layout(Me.Session)
                End If
                Return mLayout
            End Get
        End Property

#Region "ILayouts implementation"

        ''' <summary>
        ''' Delegates to the session-bound Layout helper, which returns the full data for the given
        ''' layout id and version.
        ''' </summary>
        <Log>
        Public Function GetFull(aLayoutId As Decimal, aLayoutVersion As Decimal) As LayoutFullDTO Implements ILayouts.GetFull
            Return Layout.GetFull(aLayoutId, aLayoutVersion)
        End Function

        ''' <summary>
        ''' Builds a deferred query of detail rows for every layout of the given type; nothing is
        ''' read until the caller enumerates it.
        ''' </summary>
        <Log>
        Friend Function GetLayoutDetailsByType(aLayoutType As LayoutType) As IQueryable(Of LayoutDetailDTO)
            ' The inner join matches on both VERSION and LY, so each detail row attaches only to
            ' the layout version it belongs to. A layout of this type with no detail rows yields
            ' no rows at all.
            Return From lLayout In Session.Context.RndvLy
                   Where lLayout.LY_TP = aLayoutType
                   Join lLyDetails In Session.Context.RndvLyDetails
                   On lLayout.VERSION Equals lLyDetails.VERSION And lLayout.LY Equals lLyDetails.LY
                   Select New LayoutDetailDTO With {
                    .LayoutType = lLayout.LY_TP,
                    .ShortDescription = lLayout.SHORT_DESC,
                    .ColumnID = lLyDetails.COL_ID,
                    .ColumnAscending = lLyDetails.COL_ASC,
                    .ColumnLength = lLyDetails.COL_LEN,
                    .ColumnOrder = lLyDetails.COL_ORDER,
                    .ColumnType = lLyDetails.COL_TP,
                    .ColumnAlignment = lLyDetails.COL_ALIGNMENT,
                    .ColumnAlignmentHeader = lLyDetails.COL_ALIGNMENT_HEADER,
                    .ColumnFilterable = lLyDetails.COL_FILTER,
                    .ColumnHidden = lLyDetails.COL_HIDDEN,
                    .ColumnProtected = lLyDetails.COL_PROTECTED,
                    .ColumnResizable = lLyDetails.COL_RESIZABLE,
                    .DisplayWidth = lLyDetails.DISP_WIDTH,
                    .DisplayFormat = lLyDetails.DISP_FORMAT,
                    .DisplayStyle = lLyDetails.DISP_STYLE,
                    .DisplayTitle = lLyDetails.DISP_TITLE,
                    .DisplayType = lLyDetails.DSP_TP,
                    .Layout = lLyDetails.LY,
                    .Sequence = lLyDetails.SEQ,
                    .Aggregate = lLyDetails.COL_AGGREGATE
                }
        End Function

        ''' <summary>
        ''' Interface entry point that forwards to the Friend method, so internal callers and
        ''' interface callers run the same query.
        ''' </summary>
        Private Function ILayouts_GetLayoutDetailsByType(aLayoutType As LayoutType) As IQueryable(Of LayoutDetailDTO) Implements ILayouts.GetLayoutDetailsByType
            Return GetLayoutDetailsByType(aLayoutType)
        End Function

        ''' <summary>
        ''' Returns one page of layout headers filtered by description text and by layout type,
        ''' optionally active only, sorted by short description.
        ''' </summary>
        <Log>
        Friend Function GetHeaders(aShortDescriptionFilter As String, aLayoutTypes As List(Of LayoutType),
                                   aSkip As Integer, aTake As Integer, Optional aActivesOnly As Boolean = False) As IQueryable(Of LayoutHeaderDTO)
            ' A null or empty filter becomes "", and Contains("") is true for any description, so
            ' no text filter is applied. Lowercasing both sides makes the match case-insensitive,
            ' so "Plate" also matches "plate well".
            Dim lShortDescFilter As String = If(String.IsNullOrEmpty(aShortDescriptionFilter), "",
                                                aShortDescriptionFilter).ToLower()
            ' A null type list becomes an empty list. Because the Where below requires the type to
            ' be in this list, an empty or null list returns no headers. Distinct removes repeated
            ' types before the list goes into the query.
            Dim lLayoutTypesFilter As List(Of LayoutType) = If(aLayoutTypes Is Nothing,
                                                               Enumerable.Empty(Of LayoutType).ToList(),
                                                               aLayoutTypes.Distinct().ToList())

            ' Both conditions must hold: the description contains the filter text and the layout
            ' type is in the requested list.
            Dim lLayoutsFiltered = Session.Context.RndvLy _
                                           .Where(Function(x) x.SHORT_DESC.ToLower().Contains(lShortDescFilter) _
                                                     AndAlso
                                                     lLayoutTypesFilter.Contains(x.LY_TP))
            ' The active filter is added to the same deferred query, so it is evaluated together
            ' with the other conditions.
            If aActivesOnly Then lLayoutsFiltered = lLayoutsFiltered.Where(Function(x) x.ACTIVE = NullableBool.True)
            ' Sorting before Skip and Take gives each page a fixed sequence; for example aSkip =
            ' 20 and aTake = 10 returns the 21st to 30th layouts in short-description order.
            Return lLayoutsFiltered.OrderBy(Function(x) x.SHORT_DESC) _
                                           .Skip(aSkip) _
                                           .Take(aTake) _
                                           .Select(CustomMapper.RndvLyHeaders_Dto)
        End Function

        Private Function ILayouts_GetHeaders(aShortDescriptionFilter As String, aLayoutTypes As List(Of LayoutType),
                                             aSkip As Integer, aTake As Integer, Optional aActivesOnly As Boolean = False) As IQueryable(Of LayoutHeaderDTO) _
            Implements ILayouts.GetHeaders

            Return GetHeaders(aShortDescriptionFilter, aLayoutTypes, aSkip, aTake, aActivesOnly)
        End Function

        ''' <summary>
        ''' Unfiltered header query over every layout row. GetLayouts builds its type and active
        ''' filters on top of it.
        ''' </summary>
        <Log>
        Friend Function GetHeaders() As IQueryable(Of LayoutHeaderDTO)
            Return Session.Context.RndvLy.Select(CustomMapper.RndvLyHeaders_Dto)
        End Function

        Private Function ILayouts_GetHeaders() As IQueryable(Of LayoutHeaderDTO) _
            Implements ILayouts.GetHeaders

            Return GetHeaders()
        End Function

        ''' <summary>
        ''' Describes what a layout type supports. Each capability flag is true when the
        ''' configuration object's runtime type implements the matching interface.
        ''' </summary>
        <Log>
        Public Function GetLayoutTypeConfiguration(aLayoutType As LayoutType) As LayoutConfigurationDTO Implements ILayouts.GetLayoutTypeConfiguration
            Dim lLayoutConfig As New LayoutConfigurationDTO With {.LayoutType = aLayoutType}

            ' The factory supplies the type-specific configuration; all the flags and lists set
            ' below come from this one instance.
            Dim lConfig As ILayoutConfiguration = LayoutConfigurationFactory.GetConfiguration(Session, aLayoutType)
            lLayoutConfig.SupportedColumnOptions = lConfig.SupportedColumnOptions
            lLayoutConfig.HasDefaultSort = lConfig.HasDefaultSort
            lLayoutConfig.Editable = lConfig.Editable

            ' Only configurations that carry attributes fill AttributeTypes. The value is the
            ' descriptions of the attribute types with duplicates removed; otherwise the property
            ' keeps its default.
            If GetType(IHasAttributesInLayout).IsAssignableFrom(lConfig.GetType()) Then _
                lLayoutConfig.AttributeTypes = DirectCast(lConfig, IHasAttributesInLayout).AttributeTypes.
                                               Select(Function(attrType) attrType.GetDescription()).
                                               Distinct().ToList()

            If GetType(IHasDynamicAttributesInLayout).IsAssignableFrom(lConfig.GetType()) Then _
                lLayoutConfig.DynamicAttributeTypes = DirectCast(lConfig,
                                                                 IHasDynamicAttributesInLayout).DynamicAttributeTypes.
                                                      Select(Function(attrType) attrType.GetDescription()).
                                                      Distinct().ToList()

            ' Each flag below is a pure type check: it shows whether the matching
            ' Get...ForLayoutType method will return metadata or throw for this layout type.
            lLayoutConfig.HasSamples = GetType(IHasSamplePropertiesInLayout).IsAssignableFrom(lConfig.GetType())
            lLayoutConfig.HasMethods = GetType(IHasMethodPropertiesInLayout).IsAssignableFrom(lConfig.GetType())
            lLayoutConfig.HasMethodCells = GetType(IHasMethodCellsInLayout).IsAssignableFrom(lConfig.GetType())
            lLayoutConfig.HasInfoFields = GetType(IHasInfoFieldsInLayout).IsAssignableFrom(lConfig.GetType())
            lLayoutConfig.HasButtons = GetType(IHasButtonsInLayout).IsAssignableFrom(lConfig.GetType())
            lLayoutConfig.HasLocations = GetType(IHasLocationsInLayout).IsAssignableFrom(lConfig.GetType())
            lLayoutConfig.HasPlants = GetType(IHasPlantsInLayout).IsAssignableFrom(lConfig.GetType())
            lLayoutConfig.HasSpecSets = GetType(IHasSpecSetsInLayout).IsAssignableFrom(lConfig.GetType())
            lLayoutConfig.HasMaterials = GetType(IHasMaterialPropertiesInLayout).IsAssignableFrom(lConfig.GetType())
            lLayoutConfig.HasMaterialAttributes =
                GetType(IHasMaterialAttributesInLayout).IsAssignableFrom(lConfig.GetType())
            ' Materialised into a list so the DTO holds values rather than a deferred sequence.
            lLayoutConfig.StandardProperties = lConfig.GetStandardProperties.ToList()

            Return lLayoutConfig
        End Function

        ''' <summary>
        ''' Returns method-property metadata for the layout type, or throws a BusinessException when
        ''' the type's configuration has no method properties.
        ''' </summary>
        <Log>
        Public Function GetMethodPropertiesForLayoutType(aLayoutType As LayoutType) As IQueryable(Of PropertyMetadataDTO) Implements ILayouts.GetMethodPropertiesForLayoutType
            Dim lConfig As ILayoutConfiguration = LayoutConfigurationFactory.GetConfiguration(Session, aLayoutType)
            ' SiUnmixtureSubstance is handled separately so its Comment entry can be removed;
            ' every other type with method properties gets the configuration's result unchanged.
            If aLayoutType = LayoutType.SiUnmixtureSubstance AndAlso GetType(IHasMethodPropertiesInLayout).IsAssignableFrom(lConfig.GetType()) Then

                Dim lListMeta = DirectCast(lConfig, IHasMethodPropertiesInLayout).GetMethodProperties().ToList
                ' The entry is picked by four fields together: column id ME_TP, selector ~ANY~,
                ' column type STDPROP_VTP and name Comment. FirstOrDefault plus Remove drops at
                ' most one such entry.
                Dim lComment = lListMeta.FirstOrDefault(Function(x) x.ColumnId = "ME_TP" AndAlso
                x.ColumnIdSelector = "~ANY~" AndAlso
                x.ColumnType = "STDPROP_VTP" AndAlso
                x.Name = "Comment")
                If lComment IsNot Nothing Then
                    lListMeta.Remove(lComment)
                End If
                ' AsQueryable wraps the in-memory list, so any further LINQ the caller adds runs
                ' in memory rather than against the database.
                Return lListMeta.AsQueryable()
            ElseIf GetType(IHasMethodPropertiesInLayout).IsAssignableFrom(lConfig.GetType()) Then
                Return DirectCast(lConfig, IHasMethodPropertiesInLayout).GetMethodProperties()
            Else
                ' The translated message is used as a format string, with the layout type's
                ' description filling its placeholder.
                Throw New BusinessException(
                    String.Format(GetTranslatedException("LayoutTypeMethod"),
                                  aLayoutType.GetDescription()))
            End If
        End Function

        ''' <summary>
        ''' Same shape as GetMethodPropertiesForLayoutType, applied to sample properties and their
        ''' own capability interface.
        ''' </summary>
        <Log>
        Public Function GetSamplePropertiesForLayoutType(aLayoutType As LayoutType) As IQueryable(Of PropertyMetadataDTO) Implements ILayouts.GetSamplePropertiesForLayoutType
            Dim lConfig As ILayoutConfiguration = LayoutConfigurationFactory.GetConfiguration(Session, aLayoutType)
            If aLayoutType = LayoutType.SiUnmixtureSubstance AndAlso GetType(IHasSamplePropertiesInLayout).IsAssignableFrom(lConfig.GetType()) Then

                Dim lListMeta = DirectCast(lConfig, IHasSamplePropertiesInLayout).GetSampleProperties().ToList
                ' For samples the Comment entry is matched by column id ANY_TP, column type SC_VTP
                ' and name Comment; at most one match is removed.
                Dim lComment = lListMeta.FirstOrDefault(Function(x) x.ColumnId = "ANY_TP" AndAlso
                x.ColumnType = "SC_VTP" AndAlso
                x.Name = "Comment")
                If lComment IsNot Nothing Then
                    lListMeta.Remove(lComment)
                End If
                Return lListMeta.AsQueryable()
            ElseIf GetType(IHasSamplePropertiesInLayout).IsAssignableFrom(lConfig.GetType()) Then
                Return DirectCast(lConfig, IHasSamplePropertiesInLayout).GetSampleProperties()
            Else
                Throw New BusinessException(
                    String.Format(GetTranslatedException("LayoutTypeSample"),
                                  aLayoutType.GetDescription()))
            End If
        End Function

        ''' <summary>
        ''' Returns attribute metadata when the configuration implements IHasAttributesInLayout, and
        ''' otherwise throws a translated BusinessException.
        ''' </summary>
        <Log>
        Public Function GetAttributesForLayoutType(aLayoutType As LayoutType) As IQueryable(Of PropertyMetadataDTO) Implements ILayouts.GetAttributesForLayoutType
            Dim lConfig As ILayoutConfiguration = LayoutConfigurationFactory.GetConfiguration(Session, aLayoutType)
            If GetType(IHasAttributesInLayout).IsAssignableFrom(lConfig.GetType()) Then
                Return DirectCast(lConfig, IHasAttributesInLayout).GetAttributesMetadata()
            Else
                Throw New BusinessException(
                    String.Format(GetTranslatedException("LayoutTypeAttribute"),
                                  aLayoutType.GetDescription()))
            End If
        End Function

        <Log>
        Public Function GetDynamicAttributesForLayoutType(aLayoutType As LayoutType) As IQueryable(Of PropertyMetadataDTO) Implements ILayouts.GetDynamicAttributesForLayoutType
            Dim lConfig As ILayoutConfiguration = LayoutConfigurationFactory.GetConfiguration(Session, aLayoutType)
            If GetType(IHasDynamicAttributesInLayout).IsAssignableFrom(lConfig.GetType()) Then
                Return DirectCast(lConfig, IHasDynamicAttributesInLayout).GetDynamicAttributesMetadata()
            Else
                Throw New BusinessException(
                    String.Format(GetTranslatedException("LayoutTypeDynamicAttributes"),
                                  aLayoutType.GetDescription()))
            End If
        End Function

        <Log>
        Public Function GetLocationsForLayoutType(aLayoutType As LayoutType) As IQueryable(Of PropertyMetadataDTO) Implements ILayouts.GetLocationsForLayoutType
            Dim lConfig As ILayoutConfiguration = LayoutConfigurationFactory.GetConfiguration(Session, aLayoutType)
            If GetType(IHasLocationsInLayout).IsAssignableFrom(lConfig.GetType()) Then
                Return DirectCast(lConfig, IHasLocationsInLayout).GetLocationsMetadata()
            Else
                Throw New BusinessException(
                    String.Format(GetTranslatedException("LayoutTypeAttribute"),
                                  aLayoutType.GetDescription()))
            End If
        End Function

        ''' <summary>
        ''' Returns one of three spec-set metadata queries, chosen by aSpecSetType, for layout types
        ''' whose configuration supports spec sets.
        ''' </summary>
        <Log>
        Public Function GetSpecSetsForLayoutType(aLayoutType As LayoutType,
                                                 aSpecSetType As SpecSetType) As IQueryable(Of PropertyMetadataDTO) Implements ILayouts.GetSpecSetsForLayoutType
            Dim lConfig As ILayoutConfiguration = LayoutConfigurationFactory.GetConfiguration(Session, aLayoutType)
            If GetType(IHasSpecSetsInLayout).IsAssignableFrom(lConfig.GetType()) Then
                Dim lConfigHasSpecSets As IHasSpecSetsInLayout = DirectCast(lConfig, IHasSpecSetsInLayout)
                Dim lRetVal As IQueryable(Of PropertyMetadataDTO) = Nothing
                ' A value other than SpecSetA, SpecSetB or SpecSetC matches no case, so lRetVal
                ' stays Nothing and Nothing is returned instead of an exception.
                Select Case aSpecSetType
                    Case SpecSetType.SpecSetA
                        lRetVal = lConfigHasSpecSets.GetSpecSetAMetadata()
                    Case SpecSetType.SpecSetB
                        lRetVal = lConfigHasSpecSets.GetSpecSetBMetadata()
                    Case SpecSetType.SpecSetC
                        lRetVal = lConfigHasSpecSets.GetSpecSetCMetadata()
                End Select
                Return lRetVal
            Else
                Throw New BusinessException(
                    String.Format(GetTranslatedException("LayoutTypeSpecSet"),
                                  aLayoutType.GetDescription()))
            End If
        End Function

        <Log>
        Public Function GetMethodCellsForLayoutType(aLayoutType As LayoutType) As IQueryable(Of PropertyMetadataDTO) Implements ILayouts.GetMethodCellsForLayoutType
            Dim lConfig As ILayoutConfiguration = LayoutConfigurationFactory.GetConfiguration(Session, aLayoutType)
            If GetType(IHasMethodCellsInLayout).IsAssignableFrom(lConfig.GetType()) Then
                Return DirectCast(lConfig, IHasMethodCellsInLayout).GetMethodCellsMetadata()
            Else
                Throw New BusinessException(
                    String.Format(GetTranslatedException("LayoutTypeMethodCell"),
                                  aLayoutType.GetDescription()))
            End If
        End Function

        ''' <summary>
        ''' Returns info-field metadata, typed as InfoFieldMetadataDTO rather than
        ''' PropertyMetadataDTO, for types whose configuration has info fields.
        ''' </summary>
        Public Function GetInfoFieldsForLayoutType(aLayoutType As LayoutType) As IQueryable(Of InfoFieldMetadataDTO) Implements ILayouts.GetInfoFieldsForLayoutType
            Dim lConfig As ILayoutConfiguration = LayoutConfigurationFactory.GetConfiguration(Session, aLayoutType)
            If GetType(IHasInfoFieldsInLayout).IsAssignableFrom(lConfig.GetType()) Then
                Return DirectCast(lConfig, IHasInfoFieldsInLayout).GetInfoFieldsMetadata()
            Else
                Throw New BusinessException(
                    String.Format(GetTranslatedException("LayoutTypeInfoProfie"),
                                  aLayoutType.GetDescription()))
            End If
        End Function

        ''' <summary>
        ''' Returns the button configurations for the layout type, or throws a translated
        ''' BusinessException when the configuration does not support buttons.
        ''' </summary>
        <Log>
        Public Function GetButtonsForLayoutType(aLayoutType As LayoutType) As IQueryable(Of PropertyMetadataDTO) Implements ILayouts.GetButtonsForLayoutType
            Dim lConfig As ILayoutConfiguration = LayoutConfigurationFactory.GetConfiguration(Session, aLayoutType)
            If GetType(IHasButtonsInLayout).IsAssignableFrom(lConfig.GetType()) Then
                ' The capability test decides whether the call is allowed, but the button data
                ' comes from ILayoutConfiguration itself, so no cast is needed.
                Return lConfig.GetSupportedButtonConfigurations()
            Else
                Throw New BusinessException(
                    String.Format(GetTranslatedException("LayoutTypeButton"),
                                  aLayoutType.GetDescription()))
            End If
        End Function

        <Log>
        Public Function GetPlantsForLayoutType(aLayoutType As LayoutType) As IQueryable(Of PropertyMetadataDTO) Implements ILayouts.GetPlantsForLayoutType
            Dim lConfig As ILayoutConfiguration = LayoutConfigurationFactory.GetConfiguration(Session, aLayoutType)
            If GetType(IHasPlantsInLayout).IsAssignableFrom(lConfig.GetType()) Then
                Return DirectCast(lConfig, IHasPlantsInLayout).GetPlantsMetadata()
            Else
                Throw New BusinessException(
                    String.Format(GetTranslatedException("LayoutTypeButton"),
                                  aLayoutType.GetDescription()))
            End If
        End Function


        <Log>
        Public Function GetMaterialPropertiesForLayoutType(aLayoutType As LayoutType) As IQueryable(Of PropertyMetadataDTO) Implements ILayouts.GetMaterialPropertiesForLayoutType
            Dim lConfig As ILayoutConfiguration = LayoutConfigurationFactory.GetConfiguration(Session, aLayoutType)
            If GetType(IHasMaterialPropertiesInLayout).IsAssignableFrom(lConfig.GetType()) Then
                Return DirectCast(lConfig, IHasMaterialPropertiesInLayout).GetMaterialPropertiesMetadata()
            Else
                Throw New BusinessException(
                    String.Format(GetTranslatedException("LayoutTypeMaterial"),
                                  aLayoutType.GetDescription()))
            End If
        End Function

        <Log>
        Public Function GetMaterialAttributesForLayoutType(aLayoutType As LayoutType) As IQueryable(Of PropertyMetadataDTO) Implements ILayouts.GetMaterialAttributesForLayoutType
            Dim lConfig As ILayoutConfiguration = LayoutConfigurationFactory.GetConfiguration(Session, aLayoutType)
            If GetType(IHasMaterialAttributesInLayout).IsAssignableFrom(lConfig.GetType()) Then
                Return DirectCast(lConfig, IHasMaterialAttributesInLayout).GetMaterialAttributesMetadata()
            Else
                Throw New BusinessException(
                    String.Format(GetTranslatedException("LayoutTypeAttribute"),
                                  aLayoutType.GetDescription()))
            End If
        End Function

        ''' <summary>
        ''' Lists the layout types as DTOs sorted by description; the ordering is applied to the
        ''' projected description.
        ''' </summary>
        <Log>
        Friend Function GetLayoutTypes() As IQueryable(Of LayoutTypeDTO)
            Return Session.Context.RndvLyTypes.Select(CustomMapper.RndvLyTypes_Dto).OrderBy(Function(x) x.Description)
        End Function

        Private Function ILayouts_GetLayoutTypes() As IQueryable(Of LayoutTypeDTO) Implements ILayouts.GetLayoutTypes
            Return GetLayoutTypes()
        End Function

        ''' <summary>
        ''' Optional filters over all headers: aType defaults to Nothing, which is 0 for the enum,
        ''' and 0 means "any type".
        ''' </summary>
        <Log>
        Public Function GetLayouts(Optional aType As LayoutType = Nothing, Optional aActivesOnly As Boolean = False) _
            As IQueryable(Of LayoutHeaderDTO) Implements ILayouts.GetLayouts

            Dim lResult As IQueryable(Of LayoutHeaderDTO) = GetHeaders()
            ' Both filters build on the deferred header query, so the whole result is still one
            ' query sorted by short description.
            If aType <> 0 Then lResult = lResult.Where(Function(x) x.LayoutType = aType)
            If aActivesOnly Then lResult = lResult.Where(Function(x) x.Active = NullableBool.True)
            Return lResult.OrderBy(Function(x) x.ShortDescription)
        End Function

        ''' <summary>
        ''' Collects active layouts whose preference rows have PREF_VALUE equal to aPref. When aPref
        ''' is also the value of the default-layout preference, the active PlateWell layouts with no
        ''' such preference row are added as well.
        ''' </summary>
        <Log>
        Public Function GetPlateTypeLayoutsByPref(aPref As String) As IEnumerable(Of LayoutHeaderDTO) _
            Implements ILayouts.GetPlateTypeLayoutsByPref

            Dim lResult As New List(Of LayoutHeaderDTO)
            ' Distinct layout ids referenced by a preference with this value; a layout linked by
            ' several preference rows is looked up only once.
            Dim lLayoutsIds As IQueryable(Of Decimal) = Session.Context.RndvLyPref.Where(
                                                        Function(x) x.PREF_VALUE = aPref).Select(
                                                        Function(x) x.LY).Distinct
            ' Each id runs its own lookup; an id with no active layout row is skipped and adds no
            ' header.
            For Each lLayoutId In lLayoutsIds
                ' When several active rows share this LY, FirstOrDefault maps only one of them
                ' into the result.
                Dim lLayout As RndvLy = Session.Context.RndvLy.Where(
                        Function(x) x.LY = lLayoutId AndAlso
                                    x.ACTIVE = NullableBool.True).FirstOrDefault()

                If (lLayout IsNot Nothing) Then
                    Dim lNewHeader As New LayoutHeaderDTO()
                    CustomMapper.Map(lLayout, lNewHeader)
                    lResult.Add(lNewHeader)

                End If
            Next

            ' The preference name is the enum member's text, so the stored PREF_NAME must match
            ' that text exactly.
            Dim lPrefKey As String = Preferences.DefaultLayoutIDForLayoutType_.ToString()
            Dim lDefaultLayoutId = Session.Context.RndvPref.Where(Function(x) x.PREF_NAME.Equals(lPrefKey)).FirstOrDefault()
            ' The PlateWell layouts are added only when a default-layout preference exists and its
            ' value equals aPref.
            If lDefaultLayoutId IsNot Nothing AndAlso aPref.Equals(lDefaultLayoutId.PREF_VALUE) Then
                GetPlateTypeLayoutsWithDefaultPreference(lResult)
            End If
            Return lResult.OrderBy(Function(x) x.ShortDescription)
        End Function

        ''' <summary>
        ''' Adds to the caller's list in place: each active PlateWell layout that has no preference
        ''' row named by the default-layout key is mapped and appended.
        ''' </summary>
        <Log>
        Private Sub GetPlateTypeLayoutsWithDefaultPreference(ByRef aResult As List(Of LayoutHeaderDTO))
            Dim lLayoutType As LayoutType = LayoutType.PlateWell
            Dim lPrefKey As String = Preferences.DefaultLayoutIDForLayoutType_ _
                                          .ToString()
            ' The active PlateWell layouts are loaded into a list first, and then each one is
            ' checked for a preference row.
            Dim lLayouts As List(Of RndvLy) = Session.Context.RndvLy.Where(Function(x) x.LY_TP = lLayoutType AndAlso
                                                                                        x.ACTIVE = NullableBool.True).ToList()
            For Each lLayout In lLayouts
                ' Finds a preference row for this layout with the default-layout name; any such
                ' row, whatever its value, excludes the layout here.
                Dim lLayoutHeader = Session.Context.RndvLyPref.Where(Function(x) x.LY.Equals(lLayout.LY) AndAlso
                                                  x.PREF_NAME.Equals(lPrefKey)).FirstOrDefault()
                ' Only layouts with no such row are appended, so the caller's list also receives
                ' the PlateWell layouts that have no default-layout preference of their own.
                If lLayoutHeader Is Nothing Then
                    Dim lNewHeader As New LayoutHeaderDTO()
                    CustomMapper.Map(lLayout, lNewHeader)
                    aResult.Add(lNewHeader)
                End If
            Next
        End Sub

#End Region
    End Class
End Namespace
