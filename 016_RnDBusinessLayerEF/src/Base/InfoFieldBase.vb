' Builds InfoFieldFullDTO objects for the info fields of an info card, with derived classes
' supplying entity access and mapping through abstract hooks while the base fixes the order of
' calls. Each field is mapped, given its lookup pointer and an info card version read from either
' the RndvRqIc or the RndvSpIc view, then enriched by display type. Parameter profile grids get a
' grid, layout details, versions, spec set, formulas and dynamic attribute ids; bills of material,
' component lists and spreadsheets each get their own hook. Once every field is built, list-wide
' hooks run on the result.
#Region "Imports Region"

Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Interfaces.Validated
Imports RnD.Common.Utils
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

#End Region

Namespace Base

    ''' <summary>
    ''' TIc is the card entity, TIi its field entity and TLy the optional layout row for a parameter
    ''' profile grid; the three are tied together only by the abstract hooks a derived class
    ''' implements.
    ''' </summary>
    Public MustInherit Class InfoFieldBase(Of TIc As {IInfoCardEntity}, TIi As {IInfoFieldEntity}, TLy As {IPPSGLayoutTable})
        Inherits InfoFieldBase

#Region "Constructors, Destructors and Initialization Region"

        ''' <summary>
        ''' The session is handed to the base class, which provides Session, Layout and
        ''' SetDynamicAttributeIds used below.
        ''' </summary>
        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

#End Region

#Region "Members of the card type"

        ''' <summary>
        ''' Supplies the raw field entities; both public methods start here, and GetInfoField
        ''' filters this full list rather than querying one field.
        ''' </summary>
        Protected MustOverride Function GetInfoFieldsForInfoCard(aInfoCard As TIc) As List(Of TIi)

        ''' <summary>
        ''' May return Nothing, in which case the grid falls back to the layout id already held on
        ''' the grid DTO.
        ''' </summary>
        Protected MustOverride Function GetPpsgLayout(aInfoField As TIi) As TLy

        Protected MustOverride Function MapToDTO(aInfoField As TIi) As InfoFieldFullDTO

        Protected MustOverride Function GetParameterSpecSet(aInfoField As InfoFieldFullDTO) As List(Of ParameterPPSGFullDTO)

        Protected MustOverride Function MapInfoFieldToPpsgGrid(aInfoField As TIi) As PPSGGridFullDTO

        Protected MustOverride Function GetSpreadSheet(aInfoField As TIi) As RnD.BusinessLayer.Interfaces.Model.SpreadSheet.SpreadSheetDTO

        Protected MustOverride Sub PopulateAdditionalInfoFieldProperties(aInfoFieldList As List(Of InfoFieldFullDTO))

        Protected MustOverride Sub FillValueList(aInfoFieldList As List(Of InfoFieldFullDTO))

        Protected MustOverride Function GetCalculationFormulas(aInfoFieldDTO As InfoFieldFullDTO) As List(Of CalculationFormulaDTO)

        ''' <summary>
        ''' ByRef lets an implementation replace the DTO instance; the replacement is what the
        ''' caller adds to the result.
        ''' </summary>
        Protected MustOverride Sub SetComponentListInformation(ByRef aInfoFieldDTO As InfoFieldFullDTO, aInfoCard As TIc, aInfoField As TIi)

        ''' <summary>
        ''' Receives the caller's aFetchValueList so a bill of material can skip value list loading
        ''' together with the rest of the call.
        ''' </summary>
        Protected MustOverride Sub SetBomInformation(ByRef aInfoFieldDTO As InfoFieldFullDTO, aInfoCard As TIc, aInfoField As TIi, Optional aFetchValueList As Boolean = True)

#End Region

#Region "Public Methods Region"

        ''' <summary>
        ''' Returns one DTO per entity from GetInfoFieldsForInfoCard, in the same order; an empty
        ''' entity list yields an empty list after both list-wide hooks have still run.
        ''' </summary>
        Friend Overridable Function GetInfoFields(ByVal aInfoCard As TIc, Optional ByVal aFetchValueList As Boolean = True) As List(Of InfoFieldFullDTO)
            Dim InfoFields As List(Of TIi) = GetInfoFieldsForInfoCard(aInfoCard)
            Dim ReturnValue As List(Of InfoFieldFullDTO) = New List(Of InfoFieldFullDTO)

            For Each InfoField As TIi In InfoFields
                Dim InfoFieldDTO As InfoFieldFullDTO = Me.MapToDTO(InfoField)
                ' Copied from the entity because MapToDTO does not fill it here.
                InfoFieldDTO.LookUpPtr = InfoField.LOOK_UP_PTR_IE

                ' Card kind is chosen by type name: a card type named RndvRqIc matches, RndvSpIc
                ' does not, so every card type without "RqIc" in its name takes the specification
                ' branch.
                If aInfoCard.GetType().Name.Contains("RqIc") Then
                    ' The request view is looked up by parent id, info card and node number, with
                    ' no parent version.
                    Dim lRndvRqIc As RndvRqIc = DirectCast(
                        Session.Context.RndvRqIc.FindFast(Me.Session.Context,
                                                          InfoFieldDTO.ParentId,
                                                          InfoFieldDTO.InfoCard,
                                                          InfoFieldDTO.InfoCardNodeNumber),
                          RndvRqIc)
                    ' When no row is found, InfoCardVersion is left Nothing instead of failing.
                    InfoFieldDTO.InfoCardVersion = If(lRndvRqIc Is Nothing, CType(
                        Nothing,
                        Nullable(Of Decimal)),
                                                   lRndvRqIc.IP_VERSION)
                Else
                    ' The specification view key also includes the parent version, so the DTO must
                    ' already carry ParentVersion from MapToDTO.
                    Dim lRndvSpIc As RndvSpIc = DirectCast(
                        Me.Session.Context.RndvSpIc.FindFast(Me.Session.Context,
                                                             InfoFieldDTO.ParentId,
                                                             InfoFieldDTO.ParentVersion,
                                                             InfoFieldDTO.InfoCard,
                                                             InfoFieldDTO.InfoCardNodeNumber),
                          RndvSpIc)
                    InfoFieldDTO.InfoCardVersion = If(lRndvSpIc Is Nothing, CType(Nothing, Nullable(Of Decimal)), lRndvSpIc.IP_VERSION)
                End If

                ' Only one branch runs per field; display types not listed here keep just the
                ' mapped values and the card version.
                If InfoFieldDTO.DisplayType = DisplayType.ParameterProfileGrid Then
                    InfoFieldDTO.ParameterSpecSetGrid = Me.MapInfoFieldToPpsgGrid(InfoField)
                    ' A layout row gives an exact layout and version; without it, details are
                    ' fetched by the grid's layout id alone.
                    Dim lPpsgLayoutTable As TLy = Me.GetPpsgLayout(InfoField)
                    If lPpsgLayoutTable IsNot Nothing Then
                        InfoFieldDTO.ParameterSpecSetGrid.LayoutDetails = Me.Layout.GetLayoutDetails(
                            lPpsgLayoutTable.LY,
                            lPpsgLayoutTable.LY_VERSION)
                    Else
                        Dim layoutId As Decimal = InfoFieldDTO.ParameterSpecSetGrid.Layout
                        Dim layoutVersion As Decimal = InfoFieldDTO.ParameterSpecSetGrid.LayoutVersion
                        InfoFieldDTO.ParameterSpecSetGrid.LayoutDetails = Me.Layout.GetLayoutDetailsBasedOnId(layoutId)
                    End If
                    ' These assignments need the grid object created by MapInfoFieldToPpsgGrid, so
                    ' they must follow it.
                    InfoFieldDTO.ParameterSpecSetGrid.InfoFieldVersion = InfoFieldDTO.ObjectVersion
                    InfoFieldDTO.ParameterSpecSetGrid.InfoCardVersion = InfoFieldDTO.InfoCardVersion
                    ' Called after the grid and both versions are set, so the hook sees a fully
                    ' prepared DTO.
                    InfoFieldDTO.ParameterSpecSetGrid.SpecSet = Me.GetParameterSpecSet(InfoFieldDTO)
                    ' Formulas are loaded after the spec set, and dynamic attribute ids are
                    ' assigned last, once the grid is complete.
                    InfoFieldDTO.CalculationFormulas = GetCalculationFormulas(InfoFieldDTO)
                    SetDynamicAttributeIds(InfoFieldDTO)
                ElseIf InfoFieldDTO.DisplayType = DisplayType.BillOfMaterial Then
                    ' Bills of material also receive formulas, but component lists and
                    ' spreadsheets do not.
                    Me.SetBomInformation(InfoFieldDTO, aInfoCard, InfoField, aFetchValueList)
                    InfoFieldDTO.CalculationFormulas = GetCalculationFormulas(InfoFieldDTO)
                ElseIf InfoFieldDTO.DisplayType = DisplayType.ComponentList Then
                    Me.SetComponentListInformation(InfoFieldDTO, aInfoCard, InfoField)
                ElseIf InfoFieldDTO.DisplayType = DisplayType.SpreadSheet Then
                    InfoFieldDTO.SpreadSheet = Me.GetSpreadSheet(InfoField)
                End If

                ReturnValue.Add(InfoFieldDTO)
            Next

            ' Runs once on the whole list rather than per field, so it sees every DTO built above.
            PopulateAdditionalInfoFieldProperties(ReturnValue)

            ' Passing False skips value lists here as well as inside SetBomInformation.
            If aFetchValueList Then
                FillValueList(ReturnValue)
            End If

            Return ReturnValue
        End Function

        ''' <summary>
        ''' Follows the same mapping path for a single field id; if several entities share the id,
        ''' FirstOrDefault returns the first, and if none match, Nothing is returned after the hooks
        ''' run on an empty list.
        ''' </summary>
        Friend Overridable Function GetInfoField(ByVal aInfoCard As TIc, ByVal aInfoFieldId As Decimal) As InfoFieldFullDTO
            Dim InfoFields As List(Of TIi) = GetInfoFieldsForInfoCard(aInfoCard)
            Dim ReturnValue As List(Of InfoFieldFullDTO) = New List(Of InfoFieldFullDTO)

            For Each InfoField As TIi In InfoFields
                ' The match is on the entity's II value, compared before any mapping, so only
                ' matching entities reach MapToDTO.
                If InfoField.II = aInfoFieldId Then
                    Dim InfoFieldDTO As InfoFieldFullDTO = Me.MapToDTO(InfoField)
                    InfoFieldDTO.LookUpPtr = InfoField.LOOK_UP_PTR_IE

                    If aInfoCard.GetType().Name.Contains("RqIc") Then
                        Dim lRndvRqIc As RndvRqIc = DirectCast(
                            Me.Session.Context.RndvRqIc.FindFast(
                                Session.Context,
                                InfoFieldDTO.ParentId,
                                InfoFieldDTO.InfoCard,
                                InfoFieldDTO.InfoCardNodeNumber),
                              RndvRqIc)
                        InfoFieldDTO.InfoCardVersion = If(lRndvRqIc Is Nothing, CType(
                            Nothing,
                            Nullable(Of Decimal)),
                                                       lRndvRqIc.IP_VERSION)
                    Else
                        Dim lRndvSpIc As RndvSpIc = DirectCast(
                            Me.Session.Context.RndvSpIc.FindFast(
                                Me.Session.Context,
                                InfoFieldDTO.ParentId,
                                InfoFieldDTO.ParentVersion,
                                InfoFieldDTO.InfoCard,
                                InfoFieldDTO.InfoCardNodeNumber),
                              RndvSpIc)
                        InfoFieldDTO.InfoCardVersion = If(lRndvSpIc Is Nothing, CType(
                            Nothing,
                            Nullable(Of Decimal)),
                                                       lRndvSpIc.IP_VERSION)
                    End If

                    ' Only bill of material and parameter profile grid fields are enriched here;
                    ' other display types return with mapped values and card version only.
                    If InfoFieldDTO.DisplayType = DisplayType.BillOfMaterial Then
                        ' Value lists are always requested for a single field, as there is no flag
                        ' on this method.
                        Me.SetBomInformation(InfoFieldDTO, aInfoCard, InfoField, True)
                        InfoFieldDTO.CalculationFormulas = GetCalculationFormulas(InfoFieldDTO)
                    ElseIf InfoField.DSP_TP = DisplayType.ParameterProfileGrid Then
                        InfoFieldDTO.ParameterSpecSetGrid = Me.MapInfoFieldToPpsgGrid(InfoField)
                        Dim lPpsgLayoutTable As TLy = Me.GetPpsgLayout(InfoField)
                        If lPpsgLayoutTable IsNot Nothing Then
                            InfoFieldDTO.ParameterSpecSetGrid.LayoutDetails = Me.Layout.GetLayoutDetails(
                                lPpsgLayoutTable.LY,
                                lPpsgLayoutTable.LY_VERSION)
                        Else
                            Dim layoutId As Decimal = InfoFieldDTO.ParameterSpecSetGrid.Layout
                            Dim layoutVersion As Decimal = InfoFieldDTO.ParameterSpecSetGrid.LayoutVersion
                            InfoFieldDTO.ParameterSpecSetGrid.LayoutDetails = Me.Layout.GetLayoutDetailsBasedOnId(layoutId)
                        End If
                        InfoFieldDTO.ParameterSpecSetGrid.InfoFieldVersion = InfoFieldDTO.ObjectVersion
                        InfoFieldDTO.ParameterSpecSetGrid.InfoCardVersion = InfoFieldDTO.InfoCardVersion
                        InfoFieldDTO.ParameterSpecSetGrid.SpecSet = Me.GetParameterSpecSet(InfoFieldDTO)
                        InfoFieldDTO.CalculationFormulas = GetCalculationFormulas(InfoFieldDTO)
                        SetDynamicAttributeIds(InfoFieldDTO)
                    End If

                    ReturnValue.Add(InfoFieldDTO)
                End If
            Next

            PopulateAdditionalInfoFieldProperties(ReturnValue)
            ' Called without a flag, so a single-field lookup always fills value lists.
            FillValueList(ReturnValue)
            Return ReturnValue.FirstOrDefault()
        End Function

#End Region

    End Class

End Namespace
