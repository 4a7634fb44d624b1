' Converts formulation components between Entity Framework rows and DTOs, in both directions, for
' direct components and for rolled-up components. The read methods load components either from a
' specification's component-list info field or from a saved formulation material. Each component
' is mapped through CustomMapper, its quantity string is formatted with ValueFormatter, and the
' list is sorted by OrderNumber. The save methods first renumber sequences. They then merge the
' material's loaded rows with rows the change tracker holds as Added but not yet saved, match each
' DTO to a row, update or add it, and remove whatever is left unmatched. GetAllComponentDetails
' walks a material tree recursively, collects unique ID/version pairs and hands each one to the
' lazily created Component service.
Imports System.Data.Entity

Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.FWB
Imports RnD.BusinessLayer.Interfaces.FWB.Formulation
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Component
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Exceptions
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Layout
Imports RnD.FormulaWorkbench.EF.Factory
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Common.Interfaces
Imports System.Data

''' <summary>
''' Business object for the components of a formulation material; it shares the session passed to
''' its base with the helpers it creates.
''' </summary>
Public Class FormulationMaterialComponents : Inherits FWBBusinessObject
    Implements IFormulationMaterialComponents

    Public Sub New(aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
        ' Uses the description of the FormulationComponent object type as this object's
        ' abbreviation; it is set here in the constructor, before any member runs.
        ObjectTypeAbbreviation = ObjectType.FormulationComponent.GetDescription()
    End Sub

#Region "Business Layers.."

    Private mLayout As Layout = Nothing

    Private ReadOnly Property Layout As Layout
        Get
            ' Created on first access over the same session and cached for the lifetime of this
            ' object.
            If mLayout Is Nothing Then mLayout = New Layout(Session)
            Return mLayout
        End Get
    End Property

    Private mComponent As IComponent

    Private ReadOnly Property Component As IComponent
        Get
            ' Resolved on first access from a new BelmebexIoCContainer built over this session,
            ' then cached, so every call to GetAllComponentDetails reuses one instance.
            If mComponent Is Nothing Then mComponent = (New BelmebexIoCContainer(Session)).Instance.Component
            Return mComponent
        End Get
    End Property

#End Region

#Region "IBO Implementation"

    ''' <summary>
    ''' Auto-property overridden so the constructor can assign it.
    ''' </summary>
    Protected Overrides Property ObjectTypeAbbreviation As String

#End Region

#Region "IFormulationMaterialComponents Implementation"

    ''' <summary>
    ''' Returns an empty list when the specification version has no ComponentList info field;
    ''' otherwise builds one DTO per linked component, using the eager-loaded RndvIe and
    ''' RndvSpIiComp, and sorts the result by OrderNumber.
    ''' </summary>
    Function BuildFormulationComponentList(aSpecId As Decimal, aSpecVersion As Decimal) As List(Of FormulationComponentDTO) Implements IFormulationMaterialComponents.BuildFormulationComponentList
        Dim lSpIi = _
            (From lField In _
                Session.Context.RndvSpIi.Include(Function(aSpIi) aSpIi.RndvIe).Include(Function(aSpIi) aSpIi.RndvSpIiComp)
            Where lField.SP = aSpecId AndAlso
                        lField.SP_VERSION = aSpecVersion AndAlso
                        lField.DSP_TP = DisplayType.ComponentList
            Select lField).FirstOrDefault

        Dim lComponentList = New List(Of FormulationComponentDTO)
        ' Only the first matching info field row is used, so a specification with several
        ' ComponentList fields contributes only one of them.
        If lSpIi IsNot Nothing Then
            Dim lIiComp = lSpIi.RndvSpIiComp.ToList()
            For Each lSpecIiComp As RndvSpIiComp In lIiComp
                ' One component with no loaded RndvComp aborts the whole list with a translated
                ' message that names its CP and CP_VERSION.
                If lSpecIiComp.RndvComp Is Nothing Then
                    Throw New InconsistencyException(
                        String.Format(GetTranslatedException("SpecificationComponentNotFound"), lSpecIiComp.CP,
                                      lSpecIiComp.CP_VERSION))
                End If
                ' The base component is looked up by CP and CP_VERSION through FindFast, and
                ' CustomMapper then fills the DTO's base fields from it.
                Dim lComp As RndvComp = Session.Context.RndvComp.FindFast(Session.Context, lSpecIiComp.CP, lSpecIiComp.CP_VERSION)
                Dim lComponentDTO = New FormulationComponentDTO()
                CustomMapper.Map(lComp, lComponentDTO)

                ' All components share the format of the info field's RndvIe; "F.3" is the literal
                ' fallback when no RndvIe is linked.
                lComponentDTO.Format = If(lSpIi.RndvIe IsNot Nothing, lSpIi.RndvIe.FORMAT, "F.3")
                lComponentDTO.Quantity = lSpecIiComp.QUANTITY
                lComponentDTO.Identifier = lSpecIiComp.UNIQUE_ID
                lComponentDTO.ParentIdentifier = lSpecIiComp.PARENT_IDENTIFIER
                lComponentDTO.OrderNumber = lSpecIiComp.ORDER_NUMBER
                lComponentDTO.Declared = lSpecIiComp.DECLARED
                ' A null quantity stays null, so FormatResult receives Nothing instead of zero; a
                ' value is converted with the invariant culture so the result does not depend on
                ' the thread culture.
                Dim lQty As Nullable(Of Decimal) = If(lComponentDTO.Quantity.HasValue, Convert.ToDecimal(lComponentDTO.Quantity, Globalization.CultureInfo.InvariantCulture), New Nullable(Of Decimal)())
                Dim lFormattedValue = ValueFormatter.FormatResult(lQty, Nothing, lComponentDTO.Format)
                lComponentDTO.StringQuantity = lFormattedValue.StringValue

                ' InfoCard and the two node numbers come from the info field row, so they are the
                ' same for every DTO in the list.
                lComponentDTO.InfoCard = lSpIi.IC
                lComponentDTO.InfoCardNode = lSpIi.ICNODE
                lComponentDTO.InfoFieldNode = lSpIi.IINODE
                lComponentList.Add(lComponentDTO)
            Next

            ' Sorting happens only after every DTO is built; OrderBy is stable, so components with
            ' equal order numbers keep the order of the link collection.
            lComponentList = lComponentList.OrderBy(Function(x) x.OrderNumber).ToList()
        End If

        Return lComponentList
    End Function

    ''' <summary>
    ''' Does nothing when Components is Nothing. An empty list is different: no DTO matches
    ''' anything, so every existing component of the material is marked Deleted, audited and
    ''' removed.
    ''' </summary>
    Sub SaveOrUpdateComponentList(aMaterialFromDb As RndvFmMat, aMaterialDTO As FormulationMaterialDTO) Implements IFormulationMaterialComponents.SaveOrUpdateComponentList
        If aMaterialDTO.Components IsNot Nothing Then
            ' Sequences are verified and renumbered before matching, so the order numbers written
            ' to rows are the corrected ones.
            SequenceCalculator.VerifyAndUpdateSequences(aMaterialDTO.Components.AsEnumerable(), True)
            ' The first DTO with a nonzero InfoCard supplies fallbacks for new rows whose DTO has
            ' none. Example: for A (InfoCard 0), B (5) and C (0), A is saved with IC 0, B with 5
            ' and C with 5, because the fallback is only set once B is reached.
            Dim lInfoCardFound As Boolean = False
            Dim lInfoCard, lInfoCardNodeNumber, lInfoFieldNodeNumber As Decimal

            ' ToList copies the navigation collection, so matched rows can be taken off this
            ' working list without touching the material itself.
            Dim lComponentsFromDb As List(Of RndvFmComp) = aMaterialFromDb.RndvFmComp.ToList()

            'Also add components not indexed yet in the DB
            Dim lComponentsNotSyncedWithDB As List(Of RndvFmComp) = (From lEntry In Session.Context.ChangeTracker.Entries(Of RndvFmComp)()
                                                                     Where lEntry.State = EntityState.Added AndAlso lEntry.Entity.MAT = aMaterialFromDb.UNIQUE_ID AndAlso lEntry.Entity.RQ = aMaterialFromDb.RQ AndAlso Not lComponentsFromDb.Contains(lEntry.Entity)
                                                                     Select lEntry.Entity).ToList
            ' Rows added earlier in the same session for this MAT and RQ are not yet in the
            ' navigation collection. Appending them lets a repeated save update them instead of
            ' adding a duplicate.
            If lComponentsNotSyncedWithDB IsNot Nothing AndAlso lComponentsNotSyncedWithDB.Any Then
                lComponentsFromDb.AddRange(lComponentsNotSyncedWithDB)
            End If

            For Each lComponentDTO As FormulationComponentDTO In aMaterialDTO.Components
                If Not lInfoCardFound AndAlso lComponentDTO.InfoCard <> 0 Then
                    lInfoCard = lComponentDTO.InfoCard
                    lInfoCardNodeNumber = lComponentDTO.InfoCardNode
                    lInfoFieldNodeNumber = lComponentDTO.InfoFieldNode
                    lInfoCardFound = True
                End If

                'First match the components by MAT, RQ, CP, CP_VERSION
                'Then, if for any reason, more than one matching component is found, the hit is the one among those that has the same value in the PARENT_IDENTIFIER column (could be NULL) as the PARENT_IDENTIFIER property of FormulationComponentDTO
                Dim iMat As Decimal = Convert.ToDecimal(lComponentDTO.ID, Globalization.CultureInfo.InvariantCulture)
                ' Convert.ToDecimal turns a null ID or version into 0, so such a DTO can only
                ' match a row whose CP or CP_VERSION is 0.
                Dim iMatVers As Decimal = Convert.ToDecimal(lComponentDTO.ObjectVersion, Globalization.CultureInfo.InvariantCulture)
                Dim iParent As Nullable(Of Decimal) = lComponentDTO.ParentIdentifier
                ' Keys are taken from the material DTO, not from aMaterialFromDb. Nullable.Equals
                ' treats two null parent identifiers as equal, and the first row that matches
                ' wins.
                Dim lComponentFromDb As RndvFmComp = lComponentsFromDb.FirstOrDefault(Function(x) x.MAT = aMaterialDTO.MaterialUniqueID AndAlso x.RQ = aMaterialDTO.Request AndAlso x.CP = iMat AndAlso x.CP_VERSION = iMatVers AndAlso Nullable.Equals(x.PARENT_IDENTIFIER, iParent))
                If lComponentFromDb IsNot Nothing Then
                    'update this one
                    UpdateComponent(lComponentFromDb, lComponentDTO)
                    ' Removing the matched row means a second DTO with the same key cannot claim
                    ' it again; that DTO is saved as a new row instead. Rows still in the list
                    ' after the loop are the deletions.
                    lComponentsFromDb.Remove(lComponentFromDb)
                Else
                    'save new building block
                    SaveComponent(aMaterialDTO, lComponentDTO, lInfoCard, lInfoCardNodeNumber, lInfoFieldNodeNumber)
                End If
            Next

            'For any remaining DB objects that are no longer in the DTO list..
            For Each lComponentDeleted As RndvFmComp In lComponentsFromDb
                'mark as deleted
                lComponentDeleted.WHAT = What.Deleted.GetDescription()

                'add dictionary values of what is to be audited, to the audited properties
                If lComponentDeleted.RndvFmMat IsNot Nothing Then
                    ' The audit entry is written only when the parent material is loaded, and it
                    ' records that material's value, level and order alongside the Deleted WHAT.
                    Dim lAuditedProperties = New Dictionary(Of String, Object)()
                    lAuditedProperties.Add("MATERIAL_VALUE", lComponentDeleted.RndvFmMat.MATERIAL_VALUE)
                    lAuditedProperties.Add("LEVEL", lComponentDeleted.RndvFmMat.LEVEL)
                    lAuditedProperties.Add("ORDER", lComponentDeleted.RndvFmMat.ORDER)

                    'audit - IAuditable object, WHAT string, Session object
                    lComponentDeleted.SetAuditWhatDescription(lComponentDeleted.WHAT, Session, Nothing, lAuditedProperties)
                End If

                'Actual deletion of component
                aMaterialFromDb.RndvFmComp.Remove(lComponentDeleted)
                ' A row that was only Added and never saved is detached so the context stops
                ' tracking it; removing it from the navigation collection alone would not take it
                ' out of the context.
                If lComponentsNotSyncedWithDB.Contains(lComponentDeleted) Then Session.Context.Entry(lComponentDeleted).State = EntityState.Detached
            Next
        End If
    End Sub

    ''' <summary>
    ''' Sets WHAT to Changed only when the quantity or the order number differs; a change to
    ''' Declared alone leaves WHAT as it was. Object.Equals treats two nulls as equal and compares
    ''' decimals by value, so 1.0 and 1.00 count as unchanged.
    ''' </summary>
    Private Sub SetWhatIfRequired(ByRef aComponentFromDb As RndvFmComp, aComponentDTO As FormulationComponentDTO)
        If Not (Object.Equals(aComponentFromDb.QUANTITY, aComponentDTO.Quantity)) _
            OrElse Not Object.Equals(aComponentFromDb.ORDER_NUMBER, aComponentDTO.OrderNumber) Then
            'only audit WHAT of changed if Quantity or Sort order changed
            aComponentFromDb.WHAT = What.Changed.GetDescription()
        End If
    End Sub

    ''' <summary>
    ''' Updates only the quantity, the quantity string, the order number and Declared; the keys, the
    ''' parent identifier and the info card fields of the row stay as stored.
    ''' </summary>
    Sub UpdateComponent(aComponentFromDb As RndvFmComp, aComponentDTO As FormulationComponentDTO) Implements IFormulationMaterialComponents.UpdateComponent
        ' This must run before the assignments below, because after them the compared values are
        ' always equal.
        SetWhatIfRequired(aComponentFromDb, aComponentDTO)
        aComponentFromDb.QUANTITY = aComponentDTO.Quantity
        aComponentFromDb.STRING_QUANTITY = aComponentDTO.StringQuantity
        aComponentFromDb.ORDER_NUMBER = aComponentDTO.OrderNumber
        aComponentFromDb.DECLARED = aComponentDTO.Declared
    End Sub

    ''' <summary>
    ''' The component's info card fields fall back, field by field, to the values passed in when the
    ''' DTO holds zero. ID.Value and ObjectVersion.Value throw if the DTO lacks them.
    ''' </summary>
    Sub SaveComponent(aMaterialDTO As FormulationMaterialDTO, aComponentDTO As FormulationComponentDTO, aInfoCard As Decimal, aInfoCardNodeNumber As Decimal, aInfoFieldNodeNumber As Decimal) Implements IFormulationMaterialComponents.SaveComponent
        Dim lNewFormulationComponent = New RndvFmComp With {.RQ = aMaterialDTO.Request, _
                                                            .MAT = aMaterialDTO.MaterialUniqueID, _
                                                            .UNIQUE_ID = aComponentDTO.Identifier, _
                                                            .SP = aMaterialDTO.Specification, _
                                                            .SP_VERSION = aMaterialDTO.SpecificationVersion, _
                                                            .CP = aComponentDTO.ID.Value, _
                                                            .CP_VERSION = aComponentDTO.ObjectVersion.Value, _
                                                            .IC = If(aComponentDTO.InfoCard <> 0, aComponentDTO.InfoCard, aInfoCard), _
                                                            .ICNODE = If(aComponentDTO.InfoCardNode <> 0, aComponentDTO.InfoCardNode, aInfoCardNodeNumber), _
                                                            .IINODE = If(aComponentDTO.InfoFieldNode <> 0, aComponentDTO.InfoFieldNode, aInfoFieldNodeNumber), _
                                                            .SHORT_DESCRIPTION = aComponentDTO.ShortDescription, _
                                                            .QUANTITY = aComponentDTO.Quantity, _
                                                            .STRING_QUANTITY = aComponentDTO.StringQuantity, _
                                                            .ORDER_NUMBER = aComponentDTO.OrderNumber, _
                                                            .PARENT_IDENTIFIER = aComponentDTO.ParentIdentifier, _
                                                            .LOG_HS = aComponentDTO.LogHistory, _
                                                            .DECLARED = aComponentDTO.Declared}

        ' Overwrites the LogHistory value set in the initializer, so new rows always get
        ' DefaultLogHs.
        lNewFormulationComponent.LOG_HS = DefaultLogHs
        ' WHAT is set to Added only for components the user added; other new rows keep the
        ' entity's default WHAT.
        If aComponentDTO.AddedByUser Then
            lNewFormulationComponent.WHAT = What.Added.GetDescription()
        End If
        ' Registers the new row with the context; it is written when the context is saved, and
        ' until then the next save call finds it through the change tracker.
        Session.Context.RndvFmComp.AddFast(Session.Context, lNewFormulationComponent)
    End Sub

    ''' <summary>
    ''' Unlike the direct list, a Nothing or empty rolled-up list skips the method entirely, so
    ''' existing rolled-up rows are kept instead of deleted. Deletions here set no WHAT and write no
    ''' audit.
    ''' </summary>
    Sub SaveOrUpdateRolledupComponentList(aMaterialFromDb As RndvFmMat, aMaterialDTO As FormulationMaterialDTO) Implements IFormulationMaterialComponents.SaveOrUpdateRolledupComponentList
        If (aMaterialDTO.RolledupComponents IsNot Nothing AndAlso aMaterialDTO.RolledupComponents.Count > 0) Then
            ' Rolled-up sequences are renumbered before matching, in the same way as the direct
            ' components.
            SequenceCalculator.VerifyAndUpdateSequences(aMaterialDTO.RolledupComponents.AsEnumerable(), True)
            Dim lInfoCardFound As Boolean = False
            Dim lInfoCard, lInfoCardNodeNumber, lInfoFieldNodeNumber As Decimal

            ' Working copy of the material's rolled-up rows; matched rows are taken off it so that
            ' only unmatched rows remain for removal.
            Dim lRolledupComponentsFromDb As List(Of RndvFmRolledupComp) = aMaterialFromDb.RndvFmRolledupComp.ToList()

            ' Includes rolled-up rows added earlier in this session for the same MAT and RQ, so a
            ' repeated save updates them instead of adding them twice.
            Dim lComponentsNotSyncedWithDB As List(Of RndvFmRolledupComp) = (From lEntry In Session.Context.ChangeTracker.Entries(Of RndvFmRolledupComp)()
                                                                             Where lEntry.State = EntityState.Added AndAlso lEntry.Entity.MAT = aMaterialFromDb.UNIQUE_ID AndAlso lEntry.Entity.RQ = aMaterialFromDb.RQ AndAlso Not lRolledupComponentsFromDb.Contains(lEntry.Entity)
                                                                             Select lEntry.Entity).ToList
            If lComponentsNotSyncedWithDB IsNot Nothing AndAlso lComponentsNotSyncedWithDB.Any Then
                lRolledupComponentsFromDb.AddRange(lComponentsNotSyncedWithDB)
            End If


            ' The first DTO with a nonzero InfoCard supplies the info card fallbacks for new
            ' rolled-up rows that come after it.
            For Each lRolledupComponentDTO As FormulationRolledupComponentDTO In aMaterialDTO.RolledupComponents
                If Not lInfoCardFound AndAlso lRolledupComponentDTO.InfoCard <> 0 Then
                    lInfoCard = lRolledupComponentDTO.InfoCard
                    lInfoCardNodeNumber = lRolledupComponentDTO.InfoCardNode
                    lInfoFieldNodeNumber = lRolledupComponentDTO.InfoFieldNode
                    lInfoCardFound = True
                End If

                'First match the rolledup components by MAT, RQ, CP, CP_VERSION
                'Then, if for any reason, more than one matching rolledup component is found, the hit is the one among those that has the same value in the PARENT_IDENTIFIER column (could be NULL) as the PARENT_IDENTIFIER property of FormulationRolledupComponentDTO
                Dim iMat As Decimal = Convert.ToDecimal(lRolledupComponentDTO.ID, Globalization.CultureInfo.InvariantCulture)
                ' A null ID or version becomes 0 through Convert.ToDecimal and then matches only a
                ' row stored with 0.
                Dim iMatVers As Decimal = Convert.ToDecimal(lRolledupComponentDTO.ObjectVersion, Globalization.CultureInfo.InvariantCulture)
                Dim iParent As Nullable(Of Decimal) = lRolledupComponentDTO.ParentIdentifier
                ' Matching is the same as for direct components: MAT and RQ from the DTO, CP and
                ' version, and a parent identifier that treats two nulls as equal; the first hit
                ' wins.
                Dim lRolledupComponentFromDb As RndvFmRolledupComp = lRolledupComponentsFromDb.FirstOrDefault(Function(x) x.MAT = aMaterialDTO.MaterialUniqueID AndAlso x.RQ = aMaterialDTO.Request AndAlso x.CP = iMat AndAlso x.CP_VERSION = iMatVers AndAlso Nullable.Equals(x.PARENT_IDENTIFIER, iParent))
                If lRolledupComponentFromDb IsNot Nothing Then
                    'update this one
                    UpdateRolledupComponent(lRolledupComponentFromDb, lRolledupComponentDTO)
                    ' Taking the match off the list prevents a second identical DTO from updating
                    ' the same row and marks what remains as rows to remove.
                    lRolledupComponentsFromDb.Remove(lRolledupComponentFromDb)
                Else
                    'save new building block
                    SaveRolledupComponent(aMaterialDTO, lRolledupComponentDTO, lInfoCard, lInfoCardNodeNumber, lInfoFieldNodeNumber)
                End If
            Next

            'For any remaining DB objects that are no longer in the DTO list..
            For Each lRolledupComponentDeleted As RndvFmRolledupComp In lRolledupComponentsFromDb
                'Actual deletion of rolledup component
                aMaterialFromDb.RndvFmRolledupComp.Remove(lRolledupComponentDeleted)
                ' Rolled-up rows that were only Added in this session are detached so they are not
                ' inserted on save.
                If lComponentsNotSyncedWithDB.Contains(lRolledupComponentDeleted) Then Session.Context.Entry(lRolledupComponentDeleted).State = EntityState.Detached
            Next
        End If
    End Sub

    ''' <summary>
    ''' Copies only the rolled-up quantity, its string, the order number and Declared, and sets no
    ''' WHAT.
    ''' </summary>
    Sub UpdateRolledupComponent(aRolledupComponentFromDb As RndvFmRolledupComp, aRolledupComponentDTO As FormulationRolledupComponentDTO) Implements IFormulationMaterialComponents.UpdateRolledupComponent
        aRolledupComponentFromDb.ROLLEDUP_QUANTITY = aRolledupComponentDTO.RolledupQuantity
        aRolledupComponentFromDb.STRING_ROLLEDUP_QTY = aRolledupComponentDTO.StringRolledupQuantity
        aRolledupComponentFromDb.ORDER_NUMBER = aRolledupComponentDTO.OrderNumber
        aRolledupComponentFromDb.DECLARED = aRolledupComponentDTO.Declared
    End Sub

    ''' <summary>
    ''' The DTO's Identifier is stored in COMP rather than UNIQUE_ID. This method sets no LOG_HS and
    ''' no WHAT, and ID.Value or ObjectVersion.Value throws if the DTO lacks them.
    ''' </summary>
    Sub SaveRolledupComponent(aMaterialDTO As FormulationMaterialDTO, aRolledupComponentDTO As FormulationRolledupComponentDTO, aInfoCard As Decimal, aInfoCardNodeNumber As Decimal, aInfoFieldNodeNumber As Decimal) Implements IFormulationMaterialComponents.SaveRolledupComponent
        Dim lNewFormulationRolledupComponent = New RndvFmRolledupComp With {.RQ = aMaterialDTO.Request, _
                                                                            .MAT = aMaterialDTO.MaterialUniqueID, _
                                                                            .COMP = aRolledupComponentDTO.Identifier, _
                                                                            .SP = aMaterialDTO.Specification, _
                                                                            .SP_VERSION = aMaterialDTO.SpecificationVersion, _
                                                                            .CP = aRolledupComponentDTO.ID.Value, _
                                                                            .CP_VERSION = aRolledupComponentDTO.ObjectVersion.Value, _
                                                                            .IC = If(aRolledupComponentDTO.InfoCard <> 0, aRolledupComponentDTO.InfoCard, aInfoCard), _
                                                                            .ICNODE = If(aRolledupComponentDTO.InfoCardNode <> 0, aRolledupComponentDTO.InfoCardNode, aInfoCardNodeNumber), _
                                                                            .IINODE = If(aRolledupComponentDTO.InfoFieldNode <> 0, aRolledupComponentDTO.InfoFieldNode, aInfoFieldNodeNumber), _
                                                                            .SHORT_DESCRIPTION = aRolledupComponentDTO.ShortDescription, _
                                                                            .ROLLEDUP_QUANTITY = aRolledupComponentDTO.RolledupQuantity, _
                                                                            .STRING_ROLLEDUP_QTY = aRolledupComponentDTO.StringRolledupQuantity, _
                                                                            .ORDER_NUMBER = aRolledupComponentDTO.OrderNumber, _
                                                                            .PARENT_IDENTIFIER = aRolledupComponentDTO.ParentIdentifier, _
                                                                            .DECLARED = aRolledupComponentDTO.Declared}
        ' The new row becomes visible to the change tracker query in
        ' SaveOrUpdateRolledupComponentList until the context is saved.
        Session.Context.RndvFmRolledupComp.AddFast(Session.Context, lNewFormulationRolledupComponent)
    End Sub

    ''' <summary>
    ''' Returns an empty list when no material exists for the RQ and Mat pair or when it has no
    ''' components; otherwise maps each stored row onto its base component and sorts the result by
    ''' OrderNumber.
    ''' </summary>
    Function GetFormulationComponentList(aRQ As Decimal, aMat As Decimal) As List(Of FormulationComponentDTO) Implements IFormulationMaterialComponents.GetFormulationComponentList
        Dim lFormulationMaterial As RndvFmMat = Session.Context.RndvFmMat.FindFast(Session.Context, aRQ, aMat)
        Dim lList = New List(Of FormulationComponentDTO)()
        If lFormulationMaterial IsNot Nothing Then
            Dim lFormulationComponents As ICollection(Of RndvFmComp) = lFormulationMaterial.RndvFmComp
            If lFormulationComponents IsNot Nothing AndAlso lFormulationComponents.Count > 0 Then
                For Each lFormulationComponent As RndvFmComp In lFormulationComponents
                    'first map to the base component object
                    Dim lComp As RndvComp = Session.Context.RndvComp.FindFast(Session.Context, lFormulationComponent.CP, lFormulationComponent.CP_VERSION)
                    Dim lComponentDTO = New FormulationComponentDTO()
                    CustomMapper.Map(lComp, lComponentDTO)

                    'then map to the FWB specific properties
                    lComponentDTO.InfoCard = lFormulationComponent.IC
                    lComponentDTO.InfoCardNode = lFormulationComponent.ICNODE
                    lComponentDTO.InfoFieldNode = lFormulationComponent.IINODE
                    lComponentDTO.Quantity = lFormulationComponent.QUANTITY
                    ' Replaced by the freshly formatted value a few lines below, so the stored
                    ' STRING_QUANTITY is not what the caller receives.
                    lComponentDTO.StringQuantity = lFormulationComponent.STRING_QUANTITY
                    lComponentDTO.Identifier = lFormulationComponent.UNIQUE_ID
                    lComponentDTO.ParentIdentifier = lFormulationComponent.PARENT_IDENTIFIER
                    lComponentDTO.OrderNumber = lFormulationComponent.ORDER_NUMBER
                    lComponentDTO.Declared = lFormulationComponent.DECLARED

                    ' A null quantity is passed to FormatResult as Nothing; a value is converted
                    ' with the invariant culture before formatting with the DTO's Format.
                    Dim lQty As Nullable(Of Decimal) = If(lComponentDTO.Quantity.HasValue, Convert.ToDecimal(lComponentDTO.Quantity, Globalization.CultureInfo.InvariantCulture), New Nullable(Of Decimal)())
                    Dim lFormattedValue = ValueFormatter.FormatResult(lQty, Nothing, lComponentDTO.Format)
                    lComponentDTO.StringQuantity = lFormattedValue.StringValue
                    lList.Add(lComponentDTO)
                Next

                ' Stable sort by order number; rows with equal numbers keep the order of the
                ' navigation collection.
                lList = lList.OrderBy(Function(x) x.OrderNumber).ToList()
            End If
        End If

        Return lList
    End Function

    ''' <summary>
    ''' Returns an empty list for a null root. Otherwise it first collects the unique component
    ''' ID/version pairs across the whole tree and then has the Component service load the details
    ''' of each pair.
    ''' </summary>
    Function GetAllComponentDetails(aRootMaterial As FormulationMaterialDTO) As List(Of FormulationComponentDetailsDTO) Implements IFormulationMaterialComponents.GetAllComponentDetails
        Dim lComponentDetailsList = New List(Of FormulationComponentDetailsDTO)()
        If aRootMaterial IsNot Nothing Then
            ' Fills the list before any details are loaded, so each unique pair is loaded only
            ' once even if it appears in many materials.
            GenerateUniqueCompDetails(aRootMaterial, lComponentDetailsList)

            For Each lDetails In lComponentDetailsList
                Component.LoadDetails(lDetails)
            Next
        End If

        Return lComponentDetailsList
    End Function

    ''' <summary>
    ''' Pre-order walk over the tree: rolled-up components first, then direct components, then each
    ''' child in turn. A pair already in the shared list is skipped, so a component used in several
    ''' materials appears once. A null ID or version makes the Value calls throw.
    ''' </summary>
    Private Sub GenerateUniqueCompDetails(aMaterial As FormulationMaterialDTO, aExistingComponentDetails As List(Of FormulationComponentDetailsDTO))
        If aMaterial Is Nothing OrElse aExistingComponentDetails Is Nothing Then
            ' Both arguments must be set; the recursion passes the same list down, so a null child
            ' in Children ends the walk with this exception.
            Throw New InvalidOperationException("Material or Comp details list not correctly initialized")
        End If

        'the rolledup components of the material
        If aMaterial.RolledupComponents IsNot Nothing Then
            ' The dedupe compares ID and version against the growing shared list; a new entry
            ' carries only ID and Version until LoadDetails fills the rest.
            Dim lDetailsOfExistingRolledupComponents = (From lComp In aMaterial.RolledupComponents Where Not aExistingComponentDetails.Any(Function(aCompDetail) aCompDetail.ID.Value = lComp.ID.Value AndAlso aCompDetail.Version.Value = lComp.ObjectVersion.Value) Select New FormulationComponentDetailsDTO() With {.ID = lComp.ID, .Version = lComp.ObjectVersion})
            aExistingComponentDetails.AddRange(lDetailsOfExistingRolledupComponents)
        End If

        'the direct components of the material
        If aMaterial.Components IsNot Nothing Then
            Dim lDetailsOfExistingComponents = (From lComp In aMaterial.Components Where Not aExistingComponentDetails.Any(Function(aCompDetail) aCompDetail.ID.Value = lComp.ID.Value AndAlso aCompDetail.Version.Value = lComp.ObjectVersion.Value) Select New FormulationComponentDetailsDTO() With {.ID = lComp.ID, .Version = lComp.ObjectVersion})
            aExistingComponentDetails.AddRange(lDetailsOfExistingComponents)
        End If

        'Finally recursive call with children..
        If aMaterial.Children IsNot Nothing Then
            ' Children are handled after this material's own components, so a pair first seen in a
            ' parent is never added again for a child.
            For Each lChildMaterial In aMaterial.Children
                GenerateUniqueCompDetails(lChildMaterial, aExistingComponentDetails)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns an empty list when the material is not found. Each rolled-up row is mapped onto its
    ''' base component, its quantity string is re-formatted, and the list is sorted by OrderNumber.
    ''' </summary>
    Function GetFormulationRolledupComponentList(aRQ As Decimal, aMat As Decimal) As List(Of FormulationRolledupComponentDTO) Implements IFormulationMaterialComponents.GetFormulationRolledupComponentList
        Dim lFormulationMaterial As RndvFmMat = Session.Context.RndvFmMat.FindFast(Session.Context, aRQ, aMat)
        Dim lRolledupComponentList = New List(Of FormulationRolledupComponentDTO)()
        If lFormulationMaterial Is Nothing Then Return lRolledupComponentList
        Dim lFormulationComponents As ICollection(Of RndvFmRolledupComp) = lFormulationMaterial.RndvFmRolledupComp
        For Each lFormulationComponent As RndvFmRolledupComp In lFormulationComponents
            'First map to the base component object
            Dim lComponent As RndvComp = Session.Context.RndvComp.FindFast(Session.Context, lFormulationComponent.CP, lFormulationComponent.CP_VERSION)
            Dim lRolledupComponentDTO = New FormulationRolledupComponentDTO()
            CustomMapper.Map(lComponent, lRolledupComponentDTO)

            'then map to the FWB specific properties
            lRolledupComponentDTO.RolledupQuantity = lFormulationComponent.ROLLEDUP_QUANTITY
            ' COMP holds the identifier for rolled-up rows, matching where SaveRolledupComponent
            ' stores it.
            lRolledupComponentDTO.Identifier = lFormulationComponent.COMP
            lRolledupComponentDTO.ParentIdentifier = lFormulationComponent.PARENT_IDENTIFIER
            lRolledupComponentDTO.OrderNumber = lFormulationComponent.ORDER_NUMBER
            ' A null rolled-up quantity formats as Nothing; a value is converted with the
            ' invariant culture and formatted with the Format set by CustomMapper.
            Dim lQty As Nullable(Of Decimal) = If(lRolledupComponentDTO.RolledupQuantity.HasValue, Convert.ToDecimal(lRolledupComponentDTO.RolledupQuantity, Globalization.CultureInfo.InvariantCulture), New Nullable(Of Decimal)())
            Dim lFormattedValue = ValueFormatter.FormatResult(lQty, Nothing, lRolledupComponentDTO.Format)
            lRolledupComponentDTO.StringRolledupQuantity = lFormattedValue.StringValue

            lRolledupComponentDTO.Declared = lFormulationComponent.DECLARED
            lRolledupComponentList.Add(lRolledupComponentDTO)
        Next

        ' Sorting by OrderNumber makes the list order independent of the order in which rows were
        ' loaded.
        lRolledupComponentList = lRolledupComponentList.OrderBy(Function(x) x.OrderNumber).ToList()

        Return lRolledupComponentList
    End Function

#End Region

End Class
