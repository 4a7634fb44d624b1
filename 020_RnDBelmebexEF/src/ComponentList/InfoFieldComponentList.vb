' Reads and writes the components attached to a component-list info field of a specification,
' working against the Entity Framework context held by the base class Session. Reading loads the
' stored component rows, rebuilds each full component and overlays the per-row quantities, display
' settings, synonym, group and function. Adding loads components by key, makes sure each carries a
' default synonym entry, and stamps fresh identifiers in one batch. Updating compares the new list
' against the old one, then inserts, changes or removes tracked rows with audit texts, and passes
' allergens and attributes to their own helpers. Helper objects are created lazily from the same
' Session.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.Interfaces.Belmebex.ComponentList
Imports RnD.BusinessLayer.EF.Layout
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.BusinessLayer.EF.Exceptions
Imports RnD.Belmebex.EF.ComponentList
Imports RnD.Belmebex.EF.Specification
Imports System.Data.Entity
Imports RnD.Belmebex.EF.Enums
Imports RnD.Belmebex.EF.Component
Imports RnD.Common.Model
Imports RnD.BusinessLayer.EF.Constants
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Belmebex.EF.ModelAssemblers
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods

Namespace ComponentList
Public Class InfoFieldComponentList : Inherits BusinessObject
    Implements IInfoFieldComponentList

    'GP-4459
    Const DEFAULT_SYNONYM_ID As Integer = -1
    Sub New(ByVal aSession As Interfaces.ISession(Of RnD.Model.EF.RnDConnection))
        MyBase.New(aSession)
    End Sub

    ''' <summary>
    ''' Returns a DTO holding only the layout id, layout version and layout details linked to the
    ''' given info field version. The layout link is first searched in the database and then in the
    ''' context's Local set, which holds entities attached in this session but not yet saved.
    ''' SingleOrDefault throws if more than one link matches.
    ''' </summary>
    Public Function GetHeader(ByVal aInfoFieldId As Decimal, ByVal aInfoFieldVersion As Decimal) As ComponentListFullDTO Implements IInfoFieldComponentList.GetHeader
        Dim vInfoFieldLayoutDTO As ComponentListFullDTO
        Dim componentList As New ComponentListFullDTO
        Dim infoFieldLy As Model.EF.RndvIeLy = Session.Context.RndvIeLy.SingleOrDefault(Function(lIeLy) lIeLy.IE = aInfoFieldId AndAlso lIeLy.VERSION = aInfoFieldVersion)
        'local
        If infoFieldLy Is Nothing Then
            infoFieldLy = Session.Context.RndvIeLy.Local.SingleOrDefault(Function(x) x.IE = aInfoFieldId AndAlso x.VERSION = aInfoFieldVersion)
        End If
        componentList.Layout = infoFieldLy.LY
        componentList.LayoutVersion = infoFieldLy.LY_VERSION
        componentList.LayoutDetails = Layout.GetLayoutDetails(componentList.Layout, componentList.LayoutVersion)
        vInfoFieldLayoutDTO = componentList
        Return vInfoFieldLayoutDTO
    End Function

    ''' <summary>
    ''' The info field version is first resolved through VersionValidator.GetActiveVersion. The
    ''' details come from whichever layout row for the linked LY is flagged ACTIVE, not from the
    ''' LY_VERSION stored on the link. Returns Nothing when the info field has no layout link.
    ''' </summary>
    Public Function GetLayoutDetailsOfComponentInfoField(aInfoFieldId As Decimal, aInfoFieldVersion As Decimal) As List(Of LayoutDetailDTO) Implements IInfoFieldComponentList.GetLayoutDetailsOfComponentInfoField
        Dim lIeVersion As Decimal = VersionValidator.GetActiveVersion(Of Model.EF.RndvIe)(aInfoFieldId, aInfoFieldVersion)

        Dim lIe As Model.EF.RndvIe = Session.Context.RndvIe.FindFast(Session.Context, aInfoFieldId, lIeVersion)

        Dim lLy As Model.EF.RndvIeLy = lIe.RndvIeLy.FirstOrDefault(Function(lIeLy) lIeLy.IE = lIe.IE And lIeLy.VERSION = lIe.VERSION)

        If lLy IsNot Nothing Then

            Dim lAct As Model.EF.RndvLy = Session.Context.RndvLy.FirstOrDefault(Function(x) x.LY = lLy.LY AndAlso x.ACTIVE = NullableBool.True)
            Return Layout.GetLayoutDetails(lAct.LY, lAct.VERSION)

        Else

        End If
        Return Nothing

    End Function

    ''' <summary>
    ''' Keys whose component cannot be loaded are skipped, so the result can be shorter than aKeys,
    ''' while input order is kept. Identifiers are assigned only after every component is loaded, so
    ''' the sequence is asked once for the whole batch.
    ''' </summary>
    Function GetComponentsToAdd(ByVal aKeys As List(Of GenericDTOKeys), ByVal aParentComponentId As System.Nullable(Of Decimal), ByVal aParentObjectType As ObjectType) As List(Of ComponentFullDTO) Implements IInfoFieldComponentList.GetComponentsToAdd

        Dim vComponents As List(Of ComponentFullDTO)
        Dim vComponentsToAdd As New List(Of ComponentFullDTO)

        For Each lKey In aKeys
            Dim lComponent = Component.GetFull(lKey.ID, lKey.Version)
            If Not lComponent Is Nothing Then
                'GP-4459
                AddOrUpdateDefaultSynonym(lComponent)
                vComponentsToAdd.Add(lComponent)
            End If
        Next

        'Generates new ids for each Components provided before assigning them to the Specification.
        GenerateUniqueIds(vComponentsToAdd, aParentComponentId, aParentObjectType)

        vComponents = vComponentsToAdd

        Return vComponents

    End Function

    ''' <summary>
    ''' Returns False when the new list is Nothing or no differences are found, and True after
    ''' changes are staged on the context. No save happens here. aOldComponentList.Components is
    ''' emptied of every entry that has a match in the new list, so the caller's old list is
    ''' changed.
    ''' </summary>
    Friend Function UpdateComponents(ByVal aInfoField As InfoFieldDTO,
                                     ByVal aNewComponentList As ComponentListFullDTO,
                                     ByVal aOldComponentList As ComponentListFullDTO) As Boolean Implements IInfoFieldComponentList.UpdateComponents

        Dim vComponentList As ComponentListFullDTO
        Dim vSpecificationInfoField As Model.EF.RndvSpIi
        Dim vSpecificationInfoFieldComponent As Model.EF.RndvSpIiComp
        Dim vCompareLogic As CompareLogic
        Dim lResult As ComparisonResult

        vComponentList = aNewComponentList

        If vComponentList Is Nothing Then Return False

        'Verify Component sequences, and update them if necessary. 
        SequenceCalculator.VerifyAndUpdateSequences(vComponentList.Components.AsEnumerable, True)

        vCompareLogic = CompareObjectsUtils.GetObjectComparer()
        ' The comparison runs after the sequence check, so it sees the new list as that check left
        ' it.
        lResult = vCompareLogic.Compare(aNewComponentList.Components, aOldComponentList.Components)

        'If there are no difference in Components, there is no need to save.
        If Not lResult.Differences.Any Then Return False

        ' The parent info field row is found by spec id and version, info card, card node and
        ' field node. Newly created component rows are built against it, and removed rows are
        ' re-linked to it before deletion.
        vSpecificationInfoField = Session.Context.RndvSpIi.FindFast(Session.Context, aInfoField.ParentId, aInfoField.ParentVersion,
                                                                    aInfoField.InfoCard, aInfoField.InfoCardNodeNumber, aInfoField.InfoFieldNodeNumber)

        For Each lComponentDTO In vComponentList.Components

            ' Components are matched by Identifier. Removing each match from the old list leaves
            ' only the components missing from the new list, and the second loop deletes those.
            Dim vOldDTO = aOldComponentList.Components.FirstOrDefault(Function(aX) aX.Identifier = lComponentDTO.Identifier)

            vSpecificationInfoFieldComponent = Session.Context.RndvSpIiComp.FindFast(Session.Context, lComponentDTO.Identifier)

            If Not vOldDTO Is Nothing Then aOldComponentList.Components.Remove(vOldDTO)

            ' With no row stored under this identifier the component is inserted. Components from
            ' GetComponentsToAdd carry freshly generated identifiers, so they take this path.
            If vSpecificationInfoFieldComponent Is Nothing Then
                vSpecificationInfoFieldComponent = ComponentAssembler.CreateSpecificationComponent(aInfoField, lComponentDTO, vSpecificationInfoField)
                ' Each change writes a WHAT value of added, changed or removed, and the audit
                ' description is filled with the info field's display title.
                vSpecificationInfoFieldComponent.WHAT = What.SpecificationPropertyAdded.GetDescription()
                vSpecificationInfoFieldComponent.SetAuditWhatDescription(vSpecificationInfoFieldComponent.WHAT, Session, Nothing,
                                                                         New Dictionary(Of String, Object) From {{"DSP_TITLE", aInfoField.DisplayTitle}})

                Session.Context.RndvSpIiComp.Add(vSpecificationInfoFieldComponent)
            Else
                ComponentAssembler.MapSpecificationComponentProperties(lComponentDTO, vSpecificationInfoFieldComponent)
                vSpecificationInfoFieldComponent.WHAT = What.SpecificationPropertyChanged.GetDescription()
                vSpecificationInfoFieldComponent.SetAuditWhatDescription(vSpecificationInfoFieldComponent.WHAT, Session, Nothing,
                                                                         New Dictionary(Of String, Object) From {{"DSP_TITLE", aInfoField.DisplayTitle}})

                With Session.Context
                    .Entry(vSpecificationInfoFieldComponent).CurrentValues.SetValues(vSpecificationInfoFieldComponent)
                End With
            End If

            ' For a new component there is no old DTO, so an empty list is passed as the previous
            ' attributes and every attribute counts as added.
            Me.ComponentAllergens.UpdateAdditionalAllergens(lComponentDTO, lComponentDTO.Allergens.ToList, vSpecificationInfoFieldComponent, aInfoField.DisplayTitle)

            ComponentAttributes.Update(lComponentDTO.Attributes.ToList, If(vOldDTO IsNot Nothing, vOldDTO.Attributes.ToList, New List(Of AttributeDTO)), vSpecificationInfoFieldComponent)

        Next

        ' Every entry still in the old list has no counterpart in the new list. Its allergens are
        ' updated with Nothing and its attributes against an empty new list, so all of them count
        ' as removed before the row itself is removed.
        For Each lComponentDTO In aOldComponentList.Components
            Dim lOldVersionComponent = Session.Context.RndvSpIiComp.FindFast(Session.Context, lComponentDTO.Identifier)
            lOldVersionComponent.ParentEntity = vSpecificationInfoField

            Me.ComponentAllergens.UpdateAdditionalAllergens(lComponentDTO, Nothing, lOldVersionComponent, aInfoField.DisplayTitle)

            ComponentAttributes.Update(New List(Of AttributeDTO), lComponentDTO.Attributes.ToList, lOldVersionComponent)

            lOldVersionComponent.WHAT = What.SpecificationPropertyRemoved.GetDescription()
            lOldVersionComponent.SetAuditWhatDescription(lOldVersionComponent.WHAT, Session, Nothing,
                                                         New Dictionary(Of String, Object) From {{"DSP_TITLE", aInfoField.DisplayTitle}})
            Session.Context.RndvSpIiComp.Remove(lOldVersionComponent)
        Next

        Return True

    End Function


    ''' <summary>
    ''' Loads every component row of one spec version at the given info card node and info field
    ''' node, then rebuilds each component with GetFull and overlays the row's stored values. Throws
    ''' InconsistencyException when a row's referenced component is missing. The result is sorted by
    ''' OrderNumber.
    ''' </summary>
    Friend Function GetComponentList(aSpecId As Decimal,
                                     aSpecVersion As Decimal,
                                     aInfoCardNode As Decimal,
                                     aInfoFieldDTO As InfoFieldFullDTO) As List(Of ComponentFullDTO) Implements IInfoFieldComponentList.GetComponentList
        Dim vComponentList As New List(Of ComponentFullDTO)
        Dim vRndvSpIiComps As List(Of Model.EF.RndvSpIiComp) =
            Session.Context.RndvSpIiComp.
                Where(Function(x) x.SP = aSpecId AndAlso
                                   x.SP_VERSION = aSpecVersion AndAlso
                                   x.ICNODE = aInfoCardNode AndAlso
                                   x.IINODE = aInfoFieldDTO.InfoFieldNodeNumber.Value).ToList

        For Each lSpecIICompItem In vRndvSpIiComps
            If lSpecIICompItem.RndvComp Is Nothing Then
                Throw New InconsistencyException(String.Format(GetTranslatedException("SpecificationComponentNotFound"), lSpecIICompItem.CP, lSpecIICompItem.CP_VERSION))
            Else
                Dim vComponentHeaderDTO = Component.GetFull(lSpecIICompItem.CP, lSpecIICompItem.CP_VERSION)
                vComponentHeaderDTO.Format = aInfoFieldDTO.Format
                vComponentHeaderDTO.Quantity = lSpecIICompItem.QUANTITY
                ' Both quantity properties start from the same stored QUANTITY.
                vComponentHeaderDTO.AbsoluteQuantity = lSpecIICompItem.QUANTITY
                vComponentHeaderDTO.Identifier = lSpecIICompItem.UNIQUE_ID
                vComponentHeaderDTO.ParentIdentifier = lSpecIICompItem.PARENT_IDENTIFIER
                vComponentHeaderDTO.OrderNumber = lSpecIICompItem.ORDER_NUMBER
                ' A stored 0 means the setting is unset and falls back to a default: 2 for
                ' ShowPercent and ShowGroupPercent, and 1 for the other four. For example,
                ' SHOW_PERCENT 0 becomes 2, while 3 stays 3.
                vComponentHeaderDTO.ShowPercent = If(lSpecIICompItem.SHOW_PERCENT = 0, 2, lSpecIICompItem.SHOW_PERCENT)
                vComponentHeaderDTO.RelativeChildQuantities = If(lSpecIICompItem.CHILD_QTY_RELATIVE = 0, 1, lSpecIICompItem.CHILD_QTY_RELATIVE)
                vComponentHeaderDTO.ShowGroupPercent = If(lSpecIICompItem.SHOW_PERCENT_GROUP = 0, 2, lSpecIICompItem.SHOW_PERCENT_GROUP)
                vComponentHeaderDTO.ShowFunctionPercent = If(lSpecIICompItem.SHOW_PERCENT_FUNC = 0, 1, lSpecIICompItem.SHOW_PERCENT_FUNC)
                vComponentHeaderDTO.QuantitiesRelativeToGroup = If(lSpecIICompItem.QTY_RELATIVE_TO_GROUP = 0, 1, lSpecIICompItem.QTY_RELATIVE_TO_GROUP)
                vComponentHeaderDTO.QuantitiesRelativeToFunction = If(lSpecIICompItem.QTY_RELATIVE_TO_FUNC = 0, 1, lSpecIICompItem.QTY_RELATIVE_TO_FUNC)
                vComponentHeaderDTO.ReconstitutionFactor = lSpecIICompItem.REC_FACTOR
                vComponentHeaderDTO.Declared = lSpecIICompItem.DECLARED

                ' The default synonym is added before the selected synonym is resolved, so a
                ' selection of -1 has a matching entry in Synonyms.
                AddOrUpdateDefaultSynonym(vComponentHeaderDTO)

                ' A linked synonym row takes precedence. Without one, SY = -1 selects the
                ' component's own description. Any other SY leaves the synonym values as GetFull
                ' returned them.
                If Not lSpecIICompItem.RndvSyn Is Nothing Then
                    vComponentHeaderDTO.SynonymID = lSpecIICompItem.RndvSyn.SY
                    vComponentHeaderDTO.SynonymDescription = lSpecIICompItem.RndvSyn.DESCRIPTION
                Else
                    If lSpecIICompItem.SY.HasValue AndAlso lSpecIICompItem.SY.Value = DEFAULT_SYNONYM_ID Then
                        vComponentHeaderDTO.SynonymID = DEFAULT_SYNONYM_ID
                        vComponentHeaderDTO.SynonymDescription = vComponentHeaderDTO.Description
                    End If
                End If

                ' With a linked group row its id and description are used. Otherwise the id is
                ' cleared and the free-text GROUP_NAME stored on the row is shown. Functions
                ' follow the same rule below.
                If Not lSpecIICompItem.RndvGr Is Nothing Then
                    vComponentHeaderDTO.GroupID = lSpecIICompItem.RndvGr.GR
                    vComponentHeaderDTO.GroupName = lSpecIICompItem.RndvGr.DESCRIPTION
                Else
                    vComponentHeaderDTO.GroupID = Nothing
                    vComponentHeaderDTO.GroupName = lSpecIICompItem.GROUP_NAME
                End If

                If Not lSpecIICompItem.RndvFn Is Nothing Then
                    vComponentHeaderDTO.FunctionID = lSpecIICompItem.RndvFn.FN
                    vComponentHeaderDTO.FunctionName = lSpecIICompItem.RndvFn.DESCRIPTION
                Else
                    vComponentHeaderDTO.FunctionID = Nothing
                    vComponentHeaderDTO.FunctionName = lSpecIICompItem.FUNCTION_NAME
                End If

                ' Runs after Quantity and Format have been set, because it formats from both.
                FormatQuantity(vComponentHeaderDTO)

                'Get allergens for the component
                vComponentHeaderDTO.Allergens = Me.ComponentAllergens.GetAdditionalAllergens(vComponentHeaderDTO.Identifier)

                'Get component attributes.
                Dim vComponentAttributesForComponent As IEnumerable(Of AttributeDTO) = ComponentAttributes.GetHeaders(vComponentHeaderDTO.Identifier).AsEnumerable
                ' Attributes are replaced only when the row has some. Otherwise the attributes
                ' that came from GetFull stay on the DTO.
                If vComponentAttributesForComponent.Any Then
                    vComponentHeaderDTO.Attributes = vComponentAttributesForComponent
                End If

                vComponentList.Add(vComponentHeaderDTO)
            End If
        Next

        ' OrderBy on a nullable key puts rows without an OrderNumber first, and rows with equal
        ' numbers keep their query order.
        GetComponentList = vComponentList.OrderBy(Of System.Nullable(Of Decimal))(Function(x) x.OrderNumber).ToList

    End Function

    ''' <summary>
    ''' True only when a specification info field row matches all six keys and has the ComponentList
    ''' display type.
    ''' </summary>
    Function IsComponentListInfoField(aSp As Decimal,
                               aVersion As Decimal,
                               aInfoCard As Decimal,
                               aInfoCardNode As Decimal,
                               aInfoField As Decimal,
                               aInfoFieldNode As Decimal) As Boolean Implements IInfoFieldComponentList.IsComponentListInfoField

        Return Session.Context.RndvSpIi.Any(Function(x) x.SP = aSp AndAlso
                                              x.SP_VERSION = aVersion AndAlso
                                              x.IC = aInfoCard AndAlso
                                              x.ICNODE = aInfoCardNode AndAlso
                                              x.II = aInfoField AndAlso
                                              x.IINODE = aInfoFieldNode AndAlso
                                              x.DSP_TP = DisplayType.ComponentList)

    End Function

    ''' <summary>
    ''' Ensures the component's Synonyms holds one entry with ID -1 carrying the component's short
    ''' description, description and translations. An existing entry is refreshed; otherwise a new
    ''' one is created through Synonym and put first. Repeated calls therefore do not add a second
    ''' default entry, and a Nothing component is ignored.
    ''' </summary>
    Friend Sub AddOrUpdateDefaultSynonym(ByVal aComponent As ComponentFullDTO)
        'GP-4459 Add default synonym if it's not present
        If aComponent IsNot Nothing Then
            'By design there will no synonyms on the infofield in the COPY screen
            If aComponent.Synonyms Is Nothing Then
                aComponent.Synonyms = Enumerable.Empty(Of SynonymFullDTO)()
            End If
            Dim lDefaultSynonym As SynonymFullDTO = aComponent.Synonyms.FirstOrDefault(Function(x) x.ID.Equals(CDec(DEFAULT_SYNONYM_ID)))
            If lDefaultSynonym IsNot Nothing Then
                lDefaultSynonym.ShortDescription = aComponent.ShortDescription
                lDefaultSynonym.Description = aComponent.Description
                lDefaultSynonym.Translations = aComponent.Translations
            Else
                lDefaultSynonym = Synonym.CreateSynonym
                lDefaultSynonym.ID = DEFAULT_SYNONYM_ID
                lDefaultSynonym.ShortDescription = aComponent.ShortDescription
                lDefaultSynonym.Description = aComponent.Description
                lDefaultSynonym.Translations = aComponent.Translations
                ' Prepend puts the default entry at the front of the sequence.
                aComponent.Synonyms = aComponent.Synonyms.Prepend(lDefaultSynonym)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Generates unique identifiers for components and their attributes. 
    ''' </summary>
    Private Sub GenerateUniqueIds(aComponents As List(Of ComponentFullDTO), aParentComponentId As System.Nullable(Of Decimal), aParentObjectType As ObjectType)

        Dim vRequiredComponentIds As Integer = aComponents.Count
        If vRequiredComponentIds <= 0 Then Exit Sub

        Dim vGeneratedComponentIds As List(Of Decimal)

        Select Case aParentObjectType
            Case ObjectType.Specification
                vGeneratedComponentIds = SequenceGenerator.GetSequenceList(Of Model.EF.RndvSpIiComp)(vRequiredComponentIds)
            Case ObjectType.Report
                vGeneratedComponentIds = SequenceGenerator.GetSequenceList(Of Model.EF.RndvEnIiComp)(vRequiredComponentIds)
            Case ObjectType.TSD
                vGeneratedComponentIds = SequenceGenerator.GetSequenceList(Of Model.EF.RndvSpIiComp)(vRequiredComponentIds)
            Case Else
                Throw New BusinessException($"Assignment of Components is not supported for the following object type: {aParentObjectType.ToString}")
        End Select


        ' The i-th generated value goes to the i-th component. For example, three components
        ' receive values 0, 1 and 2 of the list, and each gets the same parent identifier.
        For i = 0 To vRequiredComponentIds - 1
            Dim vComponentId As Decimal = vGeneratedComponentIds(i)
            aComponents(i).Identifier = vComponentId
            aComponents(i).ParentIdentifier = aParentComponentId

            ' The lambda is written as a Function only so it can be passed to ForEach; the True it
            ' returns is ignored. It points each attribute's ParentId at its component's new
            ' identifier.
            aComponents(i).Attributes.ToList().ForEach(Function(y)
                                                           y.ParentId = vComponentId
                                                           Return True
                                                       End Function)
        Next
    End Sub

    ''' <summary>
    ''' Sets StringQuantity from the quantity and the component's Format. The quantity is first
    ''' written with at most six decimals and without trailing zeros, then parsed back, so 1.2500000
    ''' becomes 1.25 and 0.12345678 becomes 0.123457. A Nothing quantity is passed on to the
    ''' formatter as Nothing.
    ''' </summary>
    Private Sub FormatQuantity(aComponent As ComponentFullDTO)

        Dim vQuantity As System.Nullable(Of Decimal)
        Dim vResult As FormattedValueDTO
        Dim vFormattedQuantity As String

        If aComponent Is Nothing Then Exit Sub

        vQuantity = Nothing

        If aComponent.Quantity IsNot Nothing Then
            vFormattedQuantity = aComponent.Quantity.Value.ToString("0.######", CustomConstants.Culture)
            vQuantity = Decimal.Parse(vFormattedQuantity, CustomConstants.Culture)
        End If

        vResult = ValueFormatter.FormatResult(vQuantity, Nothing, aComponent.Format)

        'GP-3999
        aComponent.StringQuantity = vResult.StringValue

    End Sub

    ''' <summary>
    ''' Each helper property builds its object on first use with this instance's Session and keeps
    ''' it for later calls, so all helpers work on the same context.
    ''' </summary>
    Private ReadOnly Property Layout() As Layout
        Get
            If mLayout Is Nothing Then mLayout = New Layout(Session)
            Return mLayout
        End Get
    End Property

    Private mLayout As Layout

    Private ReadOnly Property Component() As Component.Component
        Get
            If mComponent Is Nothing Then mComponent = New Component.Component(Session)

            Return mComponent

        End Get
    End Property
    Private mComponent As Component.Component

    Private ReadOnly Property Synonym() As Synonym
        Get
            If mSynonym Is Nothing Then mSynonym = New Synonym(Session)
            Return mSynonym
        End Get

    End Property

    Private mSynonym As Synonym

    Private ReadOnly Property ComponentAllergens() As ComponentAllergens
        Get
            If mComponentAllergens Is Nothing Then mComponentAllergens = New ComponentAllergens(Session)
            Return mComponentAllergens
        End Get

    End Property
    Private mComponentAllergens As ComponentAllergens

    ''' <summary>
    ''' Unlike the other helpers, the assembler is built without the Session.
    ''' </summary>
    Private ReadOnly Property ComponentAssembler() As ComponentAssembler
        Get
            If mComponentAssembler Is Nothing Then mComponentAssembler = New ComponentAssembler
            Return mComponentAssembler
        End Get
    End Property
    Private mComponentAssembler As ComponentAssembler

    Private ReadOnly Property ComponentAttributes() As SpecificationComponentAttributes
        Get
            If mComponentAttributes Is Nothing Then
                mComponentAttributes = New SpecificationComponentAttributes(Session)
            End If
            Return mComponentAttributes
        End Get
    End Property
    Private mComponentAttributes As SpecificationComponentAttributes
End Class
End Namespace
