' Runs the follow-up logic for an edited info field and returns the changed card. The info card
' sent from the client becomes a live instance built with its customization object. Then either a
' custom function named by the field's POSTACTION_CF or, for BOM quantities, the built-in
' BomAutoCalculation changes that instance. Every entry point finds the card and field in the root
' DTO by ID and node number, then loads the field's record with RndvIe.FindFast. Around the work
' it sets Session.SaveChangesDisabled, switches data layer synchronization off and change tracking
' on, and a Finally block reverses all three.
Imports System.Web
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Exceptions
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.InfoField
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.InfoCard
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Model
Imports RnD.CustomFunctionTypes
Imports RnD.CustomFunctionTypes.Interfaces
Imports RnD.FormulaEvaluator.Interfaces
Imports RnD.Model
Imports RnD.Model.BaseTypes
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Model.Belmebex
Imports RnD.Security
''' <summary>
''' Infocard related class
''' </summary>
Namespace InfoCard
    ''' <summary>
    ''' Implements IInfoCards on top of BusinessObject, so every method works through the Session
    ''' given to the constructor. The only state the class keeps between calls is the lazily built
    ''' BomAutoCalculation.
    ''' </summary>
    Public Class InfoCard
        Inherits BusinessObject
        Implements IInfoCards

        ''' <summary>
        ''' One logger shared by all instances. Each custom-function failure is written here
        ''' together with the original exception before a translated BusinessException replaces it.
        ''' </summary>
        Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(InfoCard))

        ''' <summary>
        ''' Backing field for BillOfMaterialAutoCalculation; it stays Nothing until a quantity
        ''' calculation first needs it.
        ''' </summary>
        Private mBomAutoCalculation As BomAutoCalculation

        Private ReadOnly Property BillOfMaterialAutoCalculation As BomAutoCalculation
            Get
                ' The calculator is built on first use with this object's Session and then reused
                ' by every later call on the same InfoCard, so all quantity calculations of one
                ' instance share it.
                If mBomAutoCalculation Is Nothing Then
                    mBomAutoCalculation = New BomAutoCalculation(Session)
                End If
                Return mBomAutoCalculation
            End Get
        End Property

        ''' <summary>
        ''' Friend, so instances are made only inside this assembly. The session passed here is
        ''' where every method gets its context, factories and the save and synchronization flags.
        ''' </summary>
        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub


        ''' <summary>
        ''' Hands the whole collection to InfoFieldPostChangeActions, sharing this class's session
        ''' and logger. That class does the work, and its Execute result is returned unchanged.
        ''' </summary>
        Public Function ExecutePostActionCollection(ByVal aPostActionCollection As InfoFieldPostActionCollectionDTO) As InfoFieldPostActionResults Implements IInfoCards.ExecutePostActionCollection
            Dim lPostFieldChangeActions As New InfoField.InfoFieldPostChangeActions(Session, Log, aPostActionCollection)
            Return lPostFieldChangeActions.Execute()
        End Function

        ''' <summary>
        ''' Entry point for a serialized root. aRootDTO is parsed as IHasInfoCards, and the card ID
        ''' and node number are taken from the single card it carries before the typed overload
        ''' runs.
        ''' </summary>
        Public Function FillRelatedInfoFields(ByVal aInfoFieldId As Decimal, ByVal aInfoFieldNodeNumber As Decimal, ByVal aRootDTO As String) As InfoCardFullDTO Implements IInfoCards.FillRelatedInfoFields
            Dim lRootDTO As RnD.BusinessLayer.Interfaces.Model.Interfaces.IHasInfoCards = aRootDTO.Deserialize(Of RnD.BusinessLayer.Interfaces.Model.Interfaces.IHasInfoCards)
            ' Single needs exactly one card: an empty list or several cards throws
            ' InvalidOperationException, so the root sent here may hold only the card being
            ' edited.
            Dim lInfoCardDTO = lRootDTO.InfoCards.Single()
            Return FillRelatedInfoFields(aInfoFieldId, aInfoFieldNodeNumber, lInfoCardDTO.ID, lInfoCardDTO.InfoCardNodeNumber, lRootDTO)
        End Function

        ''' <summary>
        ''' Runs the edit through FillRelatedInfoFieldsInternal and turns the resulting IInfoCard
        ''' into an InfoCardFullDTO with the business layer API's GetInstance, so callers receive a
        ''' DTO and not the live instance.
        ''' </summary>
        Public Function FillRelatedInfoFields(ByVal aInfoFieldId As Decimal, ByVal aInfoFieldNodeNumber As Decimal, aInfoCardId As Decimal?, ByVal aInfoCardNodeNumber As Decimal?, ByVal aRootDTO As RnD.BusinessLayer.Interfaces.Model.Interfaces.IHasInfoCards) As InfoCardFullDTO Implements IInfoCards.FillRelatedInfoFields
            Return Session.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of InfoCardFullDTO)(FillRelatedInfoFieldsInternal(aInfoFieldId, aInfoFieldNodeNumber, aInfoCardId, aInfoCardNodeNumber, aRootDTO))
        End Function

        ''' <summary>
        ''' Handles a button on an info field. The field's POSTACTION_CF names either an
        ''' IButtonActionFunction or an IButtonSelectDialogFunction, and whichever is found runs
        ''' against a live copy of the card while saving and synchronization are held off. The
        ''' IButtonResult the function produces is returned as is.
        ''' </summary>
        Public Function FillRelatedInfoFieldsInternalOnButtonClick(ByVal aInfoFieldId As Decimal, ByVal aInfoFieldNodeNumber As Decimal, aInfoCardId As Decimal?, ByVal aInfoCardNodeNumber As Decimal?, ByVal aRootDTO As RnD.BusinessLayer.Interfaces.Model.Interfaces.IHasInfoCards, ByVal aSelectedItems As String) As IButtonResult
            ' The card is matched on both ID and node number, which tells apart two occurrences of
            ' the same card in one root. aInfoCardId and aInfoCardNodeNumber must have values, or
            ' Value throws InvalidOperationException; the card must also be present, since
            ' InfoFields is read on the result next.
            Dim lInfoCardDTO = aRootDTO.InfoCards.FirstOrDefault(Function(x As InfoCardFullDTO) x.ID.Value = aInfoCardId.Value AndAlso x.InfoCardNodeNumber.Value = aInfoCardNodeNumber.Value)
            ' First, unlike the FirstOrDefault above, throws InvalidOperationException when the
            ' card has no field with this ID and node number.
            Dim lInfoFieldDTO As InfoFieldFullDTO = lInfoCardDTO.InfoFields.First(Function(x As InfoFieldFullDTO) x.ID.Value = aInfoFieldId AndAlso x.InfoFieldNodeNumber.Value = aInfoFieldNodeNumber)
            ' The field's record is fetched by ID and ObjectVersion, so the POSTACTION_CF used is
            ' the one stored for the version the client sent.
            Dim lDvi = Session.Context.RndvIe.FindFast(Session.Context, lInfoFieldDTO.ID, lInfoFieldDTO.ObjectVersion)

            ' A missing record stops the call before any instance is built or any session flag is
            ' touched.
            If (lDvi Is Nothing) Then
                Throw New BusinessException(GetTranslatedException("InfoFieldNotFound"))
            End If

            ' The customization object is made from the whole root DTO, not only from the card
            ' being edited, so custom code has the root's context available.
            Dim lCustomizationObject As ICustomizationObject = Session.CustomizationObjectFactory.BusinessLayerAPI.GetCustomizationObject(aRootDTO)
            'make infocard instance with customization object so that user-defined functions are present also
            Dim lInfoCardInstance As IInfoCard = Session.CustomizationObjectFactory.BusinessLayerAPI.GetInfoCardInstance(lInfoCardDTO, lCustomizationObject)

            ' The same POSTACTION_CF name is tried as an action function first. The select-dialog
            ' lookup runs only when that gives Nothing, so an action function wins when both could
            ' match.
            Dim lButtonActionFunction As IButtonActionFunction = CustomFunctionResolver.GetCustomFunction(Of IButtonActionFunction)(lDvi.POSTACTION_CF)
            Dim lSelectDialogFunction As IButtonSelectDialogFunction = Nothing
            If lButtonActionFunction Is Nothing Then
                lSelectDialogFunction = CustomFunctionResolver.GetCustomFunction(Of IButtonSelectDialogFunction)(lDvi.POSTACTION_CF)
            End If

            ' Neither interface matched the name, so the call fails with the translated
            ' NoCustomFunction message, with the name filled into its placeholder.
            If (lButtonActionFunction Is Nothing) And (lSelectDialogFunction Is Nothing) Then
                Throw New BusinessException(String.Format(GetTranslatedException("NoCustomFunction"), lDvi.POSTACTION_CF))
            End If

            'disable data layer sync
            Session.SaveChangesDisabled = True

            'disable change tracking for entities
            CType(lInfoCardInstance, ISynchronizable).DataLayerSyncronizationEnabled = False
            ' Change tracking is switched on for the card and, in the loop, for each field, while
            ' each field's data layer synchronization is switched off. The Finally block below
            ' reverses exactly these settings.
            CType(lInfoCardInstance, IHasChangeTracking).ChangeTrackingEnabled = True
            ' Cast(Of IHasChangeTracking) and the CType to ISynchronizable require every field
            ' instance to implement both interfaces; a field that does not throws
            ' InvalidCastException.
            For Each lTrackedInfoField As IHasChangeTracking In lInfoCardInstance.InfoFields.Cast(Of IHasChangeTracking)()
                lTrackedInfoField.ChangeTrackingEnabled = True
                CType(lTrackedInfoField, ISynchronizable).DataLayerSyncronizationEnabled = False
            Next

            ' The field is looked up again on the live instance, so the custom function receives
            ' the object that belongs to lInfoCardInstance rather than the DTO. FirstOrDefault
            ' gives Nothing when the instance lacks it, and that Nothing is passed on as is.
            Dim lInfoField = lInfoCardInstance.InfoFields.FirstOrDefault(Function(x) x.ID.Value = aInfoFieldId AndAlso x.InfoFieldNodeNumber.Value = aInfoFieldNodeNumber)
            Dim lResult As IButtonResult = Nothing
            Try
                ' An action function receives the field and the card; a select-dialog function
                ' receives aSelectedItems as a raw string instead of the field. Each call is timed
                ' inside a CustomCodeStopwatchScope that is disposed when the Using block exits,
                ' also on an exception.
                If lButtonActionFunction IsNot Nothing Then
                    Using New CustomCodeStopwatchScope(Session, lButtonActionFunction)
                        lResult = lButtonActionFunction.Execute(lInfoField, lInfoCardInstance)
                    End Using
                Else
                    Using New CustomCodeStopwatchScope(Session, lSelectDialogFunction)
                        lResult = lSelectDialogFunction.Execute(aSelectedItems, lInfoCardInstance)
                    End Using
                End If
            Catch ex As Exception
                ' Any exception from either function lands here. The English message and the
                ' original exception go to the log, while the caller gets only a translated
                ' CustomFunctionInvocationFailed BusinessException without the original attached.
                Dim lErrorMessage = String.Format("Custom function invocation '{0}' of type '{1}' failed!", lDvi.POSTACTION_CF, GetType(IPostInfofieldEditAction).Name)
                Log.Error(lErrorMessage, ex)
                Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionInvocationFailed"), lDvi.POSTACTION_CF, GetType(IPostInfofieldEditAction).Name))
            Finally
                ' Runs on success and failure alike: tracking goes off, synchronization comes back
                ' for each field and then for the card, and saving is re-enabled last. Once the
                ' Try has been entered, the session is therefore not left with SaveChangesDisabled
                ' set.
                CType(lInfoCardInstance, IHasChangeTracking).ChangeTrackingEnabled = False
                For Each lTrackedInfoField As IHasChangeTracking In lInfoCardInstance.InfoFields.Cast(Of IHasChangeTracking)()
                    lTrackedInfoField.ChangeTrackingEnabled = False
                    CType(lTrackedInfoField, ISynchronizable).DataLayerSyncronizationEnabled = True
                Next
                CType(lInfoCardInstance, ISynchronizable).DataLayerSyncronizationEnabled = True

                Session.SaveChangesDisabled = False
            End Try

            ' Nothing only when the custom function itself returned Nothing; a failure leaves
            ' through the exception above instead.
            Return lResult
        End Function

        ''' <summary>
        ''' Core of the plain field-edit path. It resolves an IPostInfofieldEditAction from the
        ''' field's POSTACTION_CF and lets it change a live copy of the card; the card it returns is
        ''' what FillRelatedInfoFields converts into a DTO.
        ''' </summary>
        Public Function FillRelatedInfoFieldsInternal(ByVal aInfoFieldId As Decimal, ByVal aInfoFieldNodeNumber As Decimal, aInfoCardId As Decimal?, ByVal aInfoCardNodeNumber As Decimal?, ByVal aRootDTO As RnD.BusinessLayer.Interfaces.Model.Interfaces.IHasInfoCards) As IInfoCard
            Dim lInfoCardDTO = aRootDTO.InfoCards.FirstOrDefault(Function(x As InfoCardFullDTO) x.ID.Value = aInfoCardId.Value AndAlso x.InfoCardNodeNumber.Value = aInfoCardNodeNumber.Value)
            Dim lInfoFieldDTO As InfoFieldFullDTO = lInfoCardDTO.InfoFields.First(Function(x As InfoFieldFullDTO) x.ID.Value = aInfoFieldId AndAlso x.InfoFieldNodeNumber.Value = aInfoFieldNodeNumber)
            ' Same lookup as the other paths: the record for this field ID and ObjectVersion
            ' supplies the custom function name.
            Dim lDvi = Session.Context.RndvIe.FindFast(Session.Context, lInfoFieldDTO.ID, lInfoFieldDTO.ObjectVersion)

            If (lDvi Is Nothing) Then
                Throw New BusinessException(GetTranslatedException("InfoFieldNotFound"))
            End If

            ' Only one interface is tried here, so a name that does not resolve to
            ' IPostInfofieldEditAction yields Nothing and ends in NoCustomFunction.
            Dim lCustomFunction As IPostInfofieldEditAction = CustomFunctionResolver.GetCustomFunction(Of IPostInfofieldEditAction)(lDvi.POSTACTION_CF)

            If (lCustomFunction Is Nothing) Then
                Throw New BusinessException(String.Format(GetTranslatedException("NoCustomFunction"), lDvi.POSTACTION_CF))
            End If


            ' Unlike the button path, the custom function is resolved before the card instance is
            ' built, so a missing function fails without creating the customization object.
            Dim lCustomizationObject As ICustomizationObject = Session.CustomizationObjectFactory.BusinessLayerAPI.GetCustomizationObject(aRootDTO)
            'make infocard instance with customization object so that user-defined functions are present also
            Dim lInfoCardInstance As IInfoCard = Session.CustomizationObjectFactory.BusinessLayerAPI.GetInfoCardInstance(lInfoCardDTO, lCustomizationObject)

            'disable data layer sync
            Session.SaveChangesDisabled = True

            'disable change tracking for entities
            CType(lInfoCardInstance, ISynchronizable).DataLayerSyncronizationEnabled = False
            ' Same setup as the button path: tracking on for card and fields, field
            ' synchronization off. The Finally below is its exact counterpart.
            CType(lInfoCardInstance, IHasChangeTracking).ChangeTrackingEnabled = True
            For Each lTrackedInfoField As IHasChangeTracking In lInfoCardInstance.InfoFields.Cast(Of IHasChangeTracking)()
                lTrackedInfoField.ChangeTrackingEnabled = True
                CType(lTrackedInfoField, ISynchronizable).DataLayerSyncronizationEnabled = False
            Next

            Dim lInfoField = lInfoCardInstance.InfoFields.FirstOrDefault(Function(x) x.ID.Value = aInfoFieldId AndAlso x.InfoFieldNodeNumber.Value = aInfoFieldNodeNumber)
            Dim lInfoCard As IInfoCard = Nothing
            Try
                Using New CustomCodeStopwatchScope(Session, lCustomFunction)
                    ' The custom function returns the card to send back. It may be
                    ' lInfoCardInstance itself or another IInfoCard; whatever it returns is passed
                    ' through unchanged.
                    lInfoCard = lCustomFunction.Execute(lInfoField, lInfoCardInstance)
                End Using


            Catch ex As Exception
                ' Wrapped the same way as elsewhere: logged with the original exception, then
                ' rethrown as a translated CustomFunctionInvocationFailed naming the function and
                ' the IPostInfofieldEditAction type.
                Dim lErrorMessage = String.Format("Custom function invocation '{0}' of type '{1}' failed!", lDvi.POSTACTION_CF, GetType(IPostInfofieldEditAction).Name)
                Log.Error(lErrorMessage, ex)
                Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionInvocationFailed"), lDvi.POSTACTION_CF, GetType(IPostInfofieldEditAction).Name))
            Finally
                ' Restores the flags in reverse order of setup, ending with SaveChangesDisabled =
                ' False.
                CType(lInfoCardInstance, IHasChangeTracking).ChangeTrackingEnabled = False
                For Each lTrackedInfoField As IHasChangeTracking In lInfoCardInstance.InfoFields.Cast(Of IHasChangeTracking)()
                    lTrackedInfoField.ChangeTrackingEnabled = False
                    CType(lTrackedInfoField, ISynchronizable).DataLayerSyncronizationEnabled = True
                Next
                CType(lInfoCardInstance, ISynchronizable).DataLayerSyncronizationEnabled = True

                Session.SaveChangesDisabled = False
            End Try

            ' Nothing when the custom function returned Nothing; the DTO conversion in
            ' FillRelatedInfoFields then receives that Nothing.
            Return lInfoCard


        End Function

        ''' <summary>
        ''' Handles an edit in a component list field. aComponentListAction.Type picks which
        ''' IPostComponentListEditAction callback runs, and the components the action names are
        ''' looked up on the live card instance before the callback is called.
        ''' </summary>
        Public Function FillRelatedInfoFieldsOnComponentListEdit(aInfoFieldId As Decimal, aInfoFieldNodeNumber As Decimal, aInfoCardId As Decimal?, aInfoCardNodeNumber As Decimal?, aComponentListAction As ComponentListAction, ByVal aRootDTO As RnD.BusinessLayer.Interfaces.Model.Interfaces.IHasInfoCards) As IInfoCard
            Dim lInfoCardDTO = aRootDTO.InfoCards.FirstOrDefault(Function(x As InfoCardFullDTO) x.ID.Value = aInfoCardId.Value AndAlso x.InfoCardNodeNumber.Value = aInfoCardNodeNumber.Value)
            Dim lInfoFieldDTO As InfoFieldFullDTO = lInfoCardDTO.InfoFields.First(Function(x As InfoFieldFullDTO) x.ID.Value = aInfoFieldId AndAlso x.InfoFieldNodeNumber.Value = aInfoFieldNodeNumber)
            Dim lDvi = Session.Context.RndvIe.FindFast(Session.Context, lInfoFieldDTO.ID, lInfoFieldDTO.ObjectVersion)

            If (lDvi Is Nothing) Then
                Throw New BusinessException(GetTranslatedException("InfoFieldNotFound"))
            End If

            ' Resolved as IPostComponentListEditAction, so the field's POSTACTION_CF must name a
            ' function of that kind or the call ends in NoCustomFunction.
            Dim lCustomFunction As IPostComponentListEditAction = CustomFunctionResolver.GetCustomFunction(Of IPostComponentListEditAction)(lDvi.POSTACTION_CF)

            If (lCustomFunction Is Nothing) Then
                Throw New BusinessException(String.Format(GetTranslatedException("NoCustomFunction"), lDvi.POSTACTION_CF))
            End If


            Dim lCustomizationObject As ICustomizationObject = Session.CustomizationObjectFactory.BusinessLayerAPI.GetCustomizationObject(aRootDTO)
            'make infocard instance with customization object so that user-defined functions are present also
            Dim lInfoCardInstance As IInfoCard = Session.CustomizationObjectFactory.BusinessLayerAPI.GetInfoCardInstance(lInfoCardDTO, lCustomizationObject)

            'disable data layer sync
            Session.SaveChangesDisabled = True

            'disable change tracking for entities
            CType(lInfoCardInstance, ISynchronizable).DataLayerSyncronizationEnabled = False
            CType(lInfoCardInstance, IHasChangeTracking).ChangeTrackingEnabled = True
            For Each lTrackedInfoField As IHasChangeTracking In lInfoCardInstance.InfoFields.Cast(Of IHasChangeTracking)()
                lTrackedInfoField.ChangeTrackingEnabled = True
                CType(lTrackedInfoField, ISynchronizable).DataLayerSyncronizationEnabled = False
            Next

            Dim lInfoField = lInfoCardInstance.InfoFields.FirstOrDefault(Function(x) x.ID.Value = aInfoFieldId AndAlso x.InfoFieldNodeNumber.Value = aInfoFieldNodeNumber)
            Dim lInfoCard As IInfoCard = Nothing
            Try
                ' A Type with no matching Case runs no callback; the method then returns Nothing,
                ' and the flags are still restored in Finally.
                Select Case aComponentListAction.Type
                    Case ComponentListActionType.CellEdit
                        ' Only the first modified component is used for a cell edit; any others in
                        ' the action are ignored.
                        Dim lModifiedComponent = aComponentListAction.ModifiedComponents.First()
                        ' Components are matched on Identifier with Equals. First throws when the
                        ' live list has no such component, and that exception is wrapped by the
                        ' Catch below like a callback failure.
                        Dim lComponent = lInfoField.ComponentList.Components.First(Function(x) x.Identifier.Equals(lModifiedComponent.Identifier))
                        ' With an AttributeID the callback receives the attribute object; without
                        ' one it receives the edited property's name as given in
                        ' lModifiedComponent.Property.
                        If lModifiedComponent.AttributeID.HasValue Then
                            Dim lAttribute = lComponent.Attributes.First(Function(x) x.ID.Value = lModifiedComponent.AttributeID.Value)
                            Using New CustomCodeStopwatchScope(Session, lCustomFunction)
                                lInfoCard = lCustomFunction.OnComponentEdited(lComponent, lAttribute, lInfoField, lInfoCardInstance)
                            End Using
                        Else
                            lInfoCard = lCustomFunction.OnComponentEdited(lComponent, lModifiedComponent.Property, lInfoField, lInfoCardInstance)
                        End If

                    Case ComponentListActionType.AddComponent
                        ' Distinct collapses repeated identifiers, and the Where walks the live
                        ' list, so the callback sees added components in list order rather than
                        ' the action's order. Identifiers with no live component are dropped
                        ' without an error.
                        Dim lModifiedComponentIDs = aComponentListAction.ModifiedComponents.Select(Function(x) x.Identifier.Value).Distinct()
                        Dim lAddedComponents = lInfoField.ComponentList.Components.Where(Function(x) lModifiedComponentIDs.Contains(x.Identifier)).ToList()
                        Using New CustomCodeStopwatchScope(Session, lCustomFunction)
                            lInfoCard = lCustomFunction.OnComponentsAdded(lAddedComponents, lInfoField, lInfoCardInstance)
                        End Using

                    Case ComponentListActionType.RemoveComponent
                        Dim lModifiedComponent = aComponentListAction.ModifiedComponents.First()
                        ' The removed component is rebuilt from the FullObject carried in the
                        ' action, not looked up on the card.
                        Dim lRemovedComponent = Session.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of ISpecificationComponent)(lModifiedComponent.FullObject)
                        Using New CustomCodeStopwatchScope(Session, lCustomFunction)
                            lInfoCard = lCustomFunction.OnComponentRemoved(lRemovedComponent, lInfoField, lInfoCardInstance)
                        End Using

                    Case ComponentListActionType.ComponentOrderChange
                        ' The index passed on is the zero-based position in the live list: with
                        ' components A, B, C and C moved, the loop counts A and B and stops at C
                        ' with lIndex = 2. If nothing matches, lMovedComponent stays Nothing and
                        ' lIndex ends at the list's count.
                        Dim lComponent = aComponentListAction.ModifiedComponents.First()
                        Dim lMovedComponent As ISpecificationComponent = Nothing
                        Dim lIndex = 0
                        For Each lCurrentComponent In lInfoField.ComponentList.Components
                            Dim lCurrentId = lCurrentComponent.Identifier
                            If (lCurrentId = lComponent.Identifier) Then
                                lMovedComponent = lCurrentComponent
                                Exit For
                            Else
                                lIndex += 1
                            End If
                        Next
                        Using New CustomCodeStopwatchScope(Session, lCustomFunction)
                            lInfoCard = lCustomFunction.OnComponentOrderChanged(lMovedComponent, lIndex, lInfoField, lInfoCardInstance)
                        End Using

                    Case ComponentListActionType.AddAllergen
                        Dim lComponent = aComponentListAction.ModifiedComponents.First()
                        Dim lComponentObj = lInfoField.ComponentList.Components.First(Function(x) x.Identifier.Equals(lComponent.Identifier))
                        ' The allergen has to be on the component's Allergens already, matched by
                        ' ID with Equals; First throws otherwise.
                        Dim lAllergen = lComponentObj.Allergens.First(Function(x) x.ID.Equals(lComponent.AllergenID))
                        Using New CustomCodeStopwatchScope(Session, lCustomFunction)
                            lInfoCard = lCustomFunction.OnAllergenAdded(lComponentObj, lAllergen, lInfoField, lInfoCardInstance)
                        End Using
                    Case ComponentListActionType.RemoveAllergen
                        Dim lComponent = aComponentListAction.ModifiedComponents.First()
                        Dim lComponentObj = lInfoField.ComponentList.Components.First(Function(x) x.Identifier.Equals(lComponent.Identifier))
                        ' For a removal the allergen is fetched through the API's
                        ' SpecificationComponent.GetAllergen by AllergenID, which must have a
                        ' value.
                        Dim lAllergen = Session.CustomizationObjectFactory.API.SpecificationComponent.GetAllergen(lComponent.AllergenID.Value)
                        Using New CustomCodeStopwatchScope(Session, lCustomFunction)
                            lInfoCard = lCustomFunction.OnAllergenRemoved(lComponentObj, lAllergen, lInfoField, lInfoCardInstance)
                        End Using
                End Select

            Catch ex As Exception
                ' Every failure above, including a First that found nothing, is logged and
                ' replaced with a translated BusinessException naming
                ' IPostComponentListEditAction.
                Dim lErrorMessage = String.Format("Custom function invocation '{0}' of type '{1}' failed!", lDvi.POSTACTION_CF, GetType(IPostComponentListEditAction).Name)
                Log.Error(lErrorMessage, ex)
                Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionInvocationFailed"), lDvi.POSTACTION_CF, GetType(IPostComponentListEditAction).Name))
            Finally
                ' Same restore sequence as the other paths, with saving re-enabled last.
                CType(lInfoCardInstance, IHasChangeTracking).ChangeTrackingEnabled = False
                For Each lTrackedInfoField As IHasChangeTracking In lInfoCardInstance.InfoFields.Cast(Of IHasChangeTracking)()
                    lTrackedInfoField.ChangeTrackingEnabled = False
                    CType(lTrackedInfoField, ISynchronizable).DataLayerSyncronizationEnabled = True
                Next
                CType(lInfoCardInstance, ISynchronizable).DataLayerSyncronizationEnabled = True

                Session.SaveChangesDisabled = False
            End Try

            ' Nothing when no Case matched or when the callback returned Nothing.
            Return lInfoCard


        End Function

        ''' <summary>
        ''' Handles an edit in a bill-of-materials field. aBomAction.Type picks the
        ''' IPostBomEditAction callback, and the header or items the action names are taken from the
        ''' live card's BillOfMaterial.
        ''' </summary>
        Public Function FillRelatedInfoFieldsOnBomEdit(aInfoFieldId As Decimal, aInfoFieldNodeNumber As Decimal, aInfoCardId As Decimal?, aInfoCardNodeNumber As Decimal?, aBomAction As BomAction, ByVal aRootDTO As RnD.BusinessLayer.Interfaces.Model.Interfaces.IHasInfoCards) As IInfoCard
            Dim lInfoCardDTO = aRootDTO.InfoCards.FirstOrDefault(Function(x As InfoCardFullDTO) x.ID.Value = aInfoCardId.Value AndAlso x.InfoCardNodeNumber.Value = aInfoCardNodeNumber.Value)
            Dim lInfoFieldDTO As InfoFieldFullDTO = lInfoCardDTO.InfoFields.First(Function(x As InfoFieldFullDTO) x.ID.Value = aInfoFieldId AndAlso x.InfoFieldNodeNumber.Value = aInfoFieldNodeNumber)
            Dim lDvi = Session.Context.RndvIe.FindFast(Session.Context, lInfoFieldDTO.ID, lInfoFieldDTO.ObjectVersion)

            If (lDvi Is Nothing) Then
                Throw New BusinessException(GetTranslatedException("InfoFieldNotFound"))
            End If

            ' Resolved as IPostBomEditAction, so the field's POSTACTION_CF must name a BOM edit
            ' function.
            Dim lCustomFunction As IPostBomEditAction = CustomFunctionResolver.GetCustomFunction(Of IPostBomEditAction)(lDvi.POSTACTION_CF)

            If (lCustomFunction Is Nothing) Then
                Throw New BusinessException(String.Format(GetTranslatedException("NoCustomFunction"), lDvi.POSTACTION_CF))
            End If


            Dim lCustomizationObject As ICustomizationObject = Session.CustomizationObjectFactory.BusinessLayerAPI.GetCustomizationObject(aRootDTO)
            'make infocard instance with customization object so that user-defined functions are present also
            Dim lInfoCardInstance As IInfoCard = Session.CustomizationObjectFactory.BusinessLayerAPI.GetInfoCardInstance(lInfoCardDTO, lCustomizationObject)

            'disable data layer sync
            Session.SaveChangesDisabled = True

            'disable change tracking for entities
            CType(lInfoCardInstance, ISynchronizable).DataLayerSyncronizationEnabled = False
            CType(lInfoCardInstance, IHasChangeTracking).ChangeTrackingEnabled = True
            For Each lTrackedInfoField As IHasChangeTracking In lInfoCardInstance.InfoFields.Cast(Of IHasChangeTracking)()
                lTrackedInfoField.ChangeTrackingEnabled = True
                CType(lTrackedInfoField, ISynchronizable).DataLayerSyncronizationEnabled = False
            Next

            Dim lInfoField = lInfoCardInstance.InfoFields.FirstOrDefault(Function(x) x.ID.Value = aInfoFieldId AndAlso x.InfoFieldNodeNumber.Value = aInfoFieldNodeNumber)
            Dim lInfoCard As IInfoCard = Nothing
            Try
                ' An action Type with no matching Case runs nothing and the method returns
                ' Nothing.
                Select Case aBomAction.Type
                    Case BomActionType.BomHeaderCellEdit
                        ' For a header edit only the property name is read from ModifiedBomHeader;
                        ' the header object handed to the callback comes from the live instance.
                        Dim lModifiedBomHeader = aBomAction.ModifiedBomHeader
                        Dim lBomHeader = lInfoField.BillOfMaterial.BomHeader
                        Using New CustomCodeStopwatchScope(Session, lCustomFunction)
                            lInfoCard = lCustomFunction.OnBomHeaderEdited(lBomHeader, lModifiedBomHeader.Property, lInfoField, lInfoCardInstance)
                        End Using


                    Case BomActionType.RemoveBomItem
                        Dim lModifiedBomItem = aBomAction.ModifiedBomItems.First()
                        ' The removed item is rebuilt from the FullObject carried in the action,
                        ' not looked up on the card.
                        Dim lRemovedBomItem = Session.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of ISpecificationBomItem)(lModifiedBomItem.FullObject)
                        Using New CustomCodeStopwatchScope(Session, lCustomFunction)
                            lInfoCard = lCustomFunction.OnBomItemRemoved(lRemovedBomItem, lInfoField, lInfoCardInstance)
                        End Using
                    Case BomActionType.AddBomItem
                        ' Items are matched on BomItemId against the action's Identifier values.
                        ' Distinct removes repeats, and the result keeps the BOM's own item order.
                        Dim lModifiedBomItemIDs = aBomAction.ModifiedBomItems.Select(Function(x) x.Identifier.Value).Distinct()
                        Dim lAddedBomItems = lInfoField.BillOfMaterial.BomItems.Where(Function(x) lModifiedBomItemIDs.Contains(x.BomItemId.Value)).ToList()
                        Using New CustomCodeStopwatchScope(Session, lCustomFunction)
                            lInfoCard = lCustomFunction.OnBomItemsAdded(lAddedBomItems, lInfoField, lInfoCardInstance)
                        End Using

                    Case BomActionType.BomItemCellEdit
                        Dim lModifiedBomItem = aBomAction.ModifiedBomItems.First()
                        ' Only the first modified item counts. BomItemId and Identifier both need
                        ' values here, or Value throws.
                        Dim lBomItem = lInfoField.BillOfMaterial.BomItems.First(Function(x) x.BomItemId.Value = lModifiedBomItem.Identifier.Value)
                        ' With an AttributeID the callback receives that attribute of the item;
                        ' otherwise it receives the edited property's name.
                        If lModifiedBomItem.AttributeID.HasValue Then
                            Dim lAttribute = lBomItem.Attributes.First(Function(x) x.ID.Value = lModifiedBomItem.AttributeID.Value)
                            Using New CustomCodeStopwatchScope(Session, lCustomFunction)
                                lInfoCard = lCustomFunction.OnBomItemEdited(lBomItem, lAttribute, lInfoField, lInfoCardInstance)
                            End Using
                        Else
                            Using New CustomCodeStopwatchScope(Session, lCustomFunction)
                                lInfoCard = lCustomFunction.OnBomItemEdited(lBomItem, lModifiedBomItem.Property, lInfoField, lInfoCardInstance)
                            End Using
                        End If
                    Case BomActionType.BomItemOrderChange
                        Dim lModifiedBomItem = aBomAction.ModifiedBomItems.First()
                        Dim lMovedBomItem As ISpecificationBomItem = Nothing
                        ' Positions count in steps of ten starting at 10: with items P, Q, R and R
                        ' moved, the loop adds 10 twice and passes lIndex = 30. Comparing two
                        ' nullable decimals gives Nothing when either is Nothing, which If treats
                        ' as False. With no match, lMovedBomItem is Nothing and lIndex is ten
                        ' times the item count plus 10.
                        Dim lIndex = 10
                        For Each lBomItem In lInfoField.BillOfMaterial.BomItems
                            If lBomItem.BomItemId = lModifiedBomItem.Identifier Then
                                lMovedBomItem = lBomItem
                                Exit For
                            Else
                                lIndex += 10
                            End If
                        Next
                        Using New CustomCodeStopwatchScope(Session, lCustomFunction)
                            lInfoCard = lCustomFunction.OnBomItemOrderChanged(lMovedBomItem, lIndex, lInfoField, lInfoCardInstance)
                        End Using
                End Select

            Catch ex As Exception
                ' Logged with the original exception and rethrown as a translated
                ' BusinessException naming IPostBomEditAction.
                Dim lErrorMessage = String.Format("Custom function invocation '{0}' of type '{1}' failed!", lDvi.POSTACTION_CF, GetType(IPostBomEditAction).Name)
                Log.Error(lErrorMessage, ex)
                Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionInvocationFailed"), lDvi.POSTACTION_CF, GetType(IPostBomEditAction).Name))
            Finally
                ' Restores tracking, synchronization and saving whether the callback succeeded or
                ' not.
                CType(lInfoCardInstance, IHasChangeTracking).ChangeTrackingEnabled = False
                For Each lTrackedInfoField As IHasChangeTracking In lInfoCardInstance.InfoFields.Cast(Of IHasChangeTracking)()
                    lTrackedInfoField.ChangeTrackingEnabled = False
                    CType(lTrackedInfoField, ISynchronizable).DataLayerSyncronizationEnabled = True
                Next
                CType(lInfoCardInstance, ISynchronizable).DataLayerSyncronizationEnabled = True

                Session.SaveChangesDisabled = False
            End Try

            ' Nothing when no Case matched or when the callback returned Nothing.
            Return lInfoCard


        End Function

        ''' <summary> Create/Modify the given Bill of Materials. </summary>
        ''' <param name="aInfoFieldId">       Infofield ID. </param>
        ''' <param name="aInfoFieldNodeNumber"> Infofield Node Number. </param>
        ''' <param name="aInfoCardId"> Infocard ID. </param>
        ''' <param name="aInfoCardNodeNumber"> Infocard Node Number. </param>
        ''' <param name="aBomAction"> Bom Action. </param>
        ''' <param name="aRootDTO">           the Root DTO. </param>
        ''' <returns> Core Infocard. </returns>
        Public Function CalculateQuantityValuesOnBomEdit(ByVal aInfoFieldId As Decimal, ByVal aInfoFieldNodeNumber As Decimal, ByVal aInfoCardId As Decimal?, ByVal aInfoCardNodeNumber As Decimal?, ByVal aBomAction As BomAction, ByVal aRootDTO As RnD.BusinessLayer.Interfaces.Model.Interfaces.IHasInfoCards) As (IInfoCard, QuantityCalculationValidationResult)
            ' Starts as the default result with ErrorCode -1 for this field's node number. It is
            ' replaced only when a calculation below throws a caught exception, and a later
            ' failure overwrites an earlier one.
            Dim lResult = New QuantityCalculationValidationResult() With {.ErrorCode = -1, .InfoFieldNodeNumber = aInfoFieldNodeNumber}
            Dim lInfoCardDTO = aRootDTO.InfoCards.FirstOrDefault(Function(x As InfoCardFullDTO) x.ID.Value = aInfoCardId.Value AndAlso x.InfoCardNodeNumber.Value = aInfoCardNodeNumber.Value)
            Dim lInfoFieldDTO As InfoFieldFullDTO = lInfoCardDTO.InfoFields.First(Function(x As InfoFieldFullDTO) x.ID.Value = aInfoFieldId AndAlso x.InfoFieldNodeNumber.Value = aInfoFieldNodeNumber)
            Dim lDvi = Session.Context.RndvIe.FindFast(Session.Context, lInfoFieldDTO.ID, lInfoFieldDTO.ObjectVersion)

            If (lDvi Is Nothing) Then
                Throw New BusinessException(GetTranslatedException("InfoFieldNotFound"))
            End If

            ' No custom function is resolved here. lDvi is only checked for existence, and all
            ' changes come from BillOfMaterialAutoCalculation and the arithmetic below.
            Dim lCustomizationObject As ICustomizationObject = Session.CustomizationObjectFactory.BusinessLayerAPI.GetCustomizationObject(aRootDTO)
            'make infocard instance with customization object so that user-defined functions are present also
            Dim lInfoCardInstance As IInfoCard = Session.CustomizationObjectFactory.BusinessLayerAPI.GetInfoCardInstance(lInfoCardDTO, lCustomizationObject)

            'disable data layer sync
            Session.SaveChangesDisabled = True

            'disable change tracking for entities
            CType(lInfoCardInstance, ISynchronizable).DataLayerSyncronizationEnabled = False
            CType(lInfoCardInstance, IHasChangeTracking).ChangeTrackingEnabled = True
            For Each lTrackedInfoField As IHasChangeTracking In lInfoCardInstance.InfoFields.Cast(Of IHasChangeTracking)()
                lTrackedInfoField.ChangeTrackingEnabled = True
                CType(lTrackedInfoField, ISynchronizable).DataLayerSyncronizationEnabled = False
            Next

            Dim lInfoField = lInfoCardInstance.InfoFields.FirstOrDefault(Function(x) x.ID.Value = aInfoFieldId AndAlso x.InfoFieldNodeNumber.Value = aInfoFieldNodeNumber)
            Dim lInfoCard As IInfoCard = Nothing
            ' This Try has no Catch. An exception the inner handlers do not catch, such as one
            ' from CalculateBomItemConversionQuantity, propagates unwrapped after the Finally
            ' restores the flags.
            Try
                ' Header and item changes are both handled when both are present, header first and
                ' then items.
                If (aBomAction.ModifiedBomHeader IsNot Nothing) Then
                    Select Case aBomAction.ModifiedBomHeader.Property
                        ' CalculationFlag, Unit and ToUnit all recompute the header quantities
                        ' from the field. A CalculationException becomes an error code in the
                        ' result instead of failing the call.
                        Case "CalculationFlag"
                            Try
                                BillOfMaterialAutoCalculation.CalculateBomHeaderQuantities(lInfoField)
                            Catch ex As CalculationException
                                lResult = New QuantityCalculationValidationResult() With {.InfoFieldNodeNumber = aInfoFieldNodeNumber, .ErrorCode = ex.ErrorCode}
                            End Try
                            lInfoCard = lInfoCardInstance
                        Case "BaseQuantity"
                            Dim lBomHeader = lInfoField.BillOfMaterial.BomHeader
                            ' ConversionQuantity = BaseQuantity × ConversionFactor, so 2 × 0.5
                            ' gives 1. If either input is empty, the previous ConversionQuantity
                            ' is kept.
                            If lBomHeader.BaseQuantity.HasValue AndAlso lBomHeader.ConversionFactor.HasValue Then
                                lBomHeader.ConversionQuantity = lBomHeader.BaseQuantity.Value * lBomHeader.ConversionFactor.Value
                            End If
                            lInfoCard = lInfoCardInstance
                        Case "ConversionFactor"
                            Dim lBomHeader = lInfoField.BillOfMaterial.BomHeader
                            ' Cleared first, so when BaseQuantity or the new ConversionFactor is
                            ' empty the header ends with no ConversionQuantity rather than the old
                            ' one. Otherwise it is recomputed, so 4 × 0.25 gives 1.
                            lBomHeader.ConversionQuantity = Nothing
                            If lBomHeader.BaseQuantity.HasValue AndAlso lBomHeader.ConversionFactor.HasValue Then
                                lBomHeader.ConversionQuantity = lBomHeader.BaseQuantity.Value * lBomHeader.ConversionFactor.Value
                            End If
                            lInfoCard = lInfoCardInstance
                        Case "ConversionQuantity"
                            Dim lBomHeader = lInfoField.BillOfMaterial.BomHeader
                            ' The factor is derived backwards from the value the user typed:
                            ' DecimalValue 3 over BaseQuantity 2 gives ConversionFactor 1.5. A
                            ' BaseQuantity of zero raises DivideByZeroException, which no handler
                            ' here catches. ConversionQuantity itself is not assigned in this
                            ' branch.
                            If lBomHeader.BaseQuantity.HasValue AndAlso aBomAction.ModifiedBomHeader.DecimalValue.HasValue Then
                                lBomHeader.ConversionFactor = aBomAction.ModifiedBomHeader.DecimalValue.Value / lBomHeader.BaseQuantity.Value
                            End If
                            lInfoCard = lInfoCardInstance
                        Case "Unit"
                            Try
                                BillOfMaterialAutoCalculation.CalculateBomHeaderQuantities(lInfoField)
                            Catch ex As CalculationException
                                lResult = New QuantityCalculationValidationResult() With {.InfoFieldNodeNumber = aInfoFieldNodeNumber, .ErrorCode = ex.ErrorCode}
                            End Try
                            lInfoCard = lInfoCardInstance
                        Case "ToUnit"
                            Try
                                BillOfMaterialAutoCalculation.CalculateBomHeaderQuantities(lInfoField)
                            Catch ex As CalculationException
                                lResult = New QuantityCalculationValidationResult() With {.InfoFieldNodeNumber = aInfoFieldNodeNumber, .ErrorCode = ex.ErrorCode}
                            End Try
                            lInfoCard = lInfoCardInstance
                    End Select
                End If

                ' Each modified item is processed in turn, so the same header recalculation may
                ' run once per item.
                If (aBomAction.ModifiedBomItems IsNot Nothing) Then
                    For Each aModifiedBomItem In aBomAction.ModifiedBomItems


                        Select Case aModifiedBomItem.Property
                            Case "CalculationFlag"
                                Try
                                    BillOfMaterialAutoCalculation.CalculateBomHeaderQuantities(lInfoField)
                                Catch ex As CalculationException
                                    lResult = New QuantityCalculationValidationResult() With {.InfoFieldNodeNumber = aInfoFieldNodeNumber, .ErrorCode = ex.ErrorCode}
                                End Try
                                lInfoCard = lInfoCardInstance

                            ' The item's own conversion quantity is recomputed first, outside the
                            ' Try, so the header totals include it. A CalculationException becomes
                            ' an error code and a BusinessException becomes an error message.
                            Case "Quantity"
                                BillOfMaterialAutoCalculation.CalculateBomItemConversionQuantity(aModifiedBomItem.Identifier.Value, lInfoField)
                                Try
                                    BillOfMaterialAutoCalculation.CalculateBomHeaderQuantities(lInfoField)
                                Catch ae As CalculationException
                                    lResult = New QuantityCalculationValidationResult() With {.InfoFieldNodeNumber = aInfoFieldNodeNumber, .ErrorCode = ae.ErrorCode}
                                Catch bex As BusinessException
                                    lResult = New QuantityCalculationValidationResult() With {.InfoFieldNodeNumber = aInfoFieldNodeNumber, .ErrorMessage = bex.Message}
                                End Try

                                ' Only the Quantity case follows up with the header's conversion
                                ' quantity, and it does so after the header totals have been
                                ' recalculated.
                                BillOfMaterialAutoCalculation.CalculateBomHeaderConversionQuantity(lInfoField)
                                lInfoCard = lInfoCardInstance
                            ' ConversionFactor runs the same two steps as Quantity but without the
                            ' header conversion step.
                            Case "ConversionFactor"
                                BillOfMaterialAutoCalculation.CalculateBomItemConversionQuantity(aModifiedBomItem.Identifier.Value, lInfoField)
                                Try
                                    BillOfMaterialAutoCalculation.CalculateBomHeaderQuantities(lInfoField)
                                Catch ae As CalculationException
                                    lResult = New QuantityCalculationValidationResult() With {.InfoFieldNodeNumber = aInfoFieldNodeNumber, .ErrorCode = ae.ErrorCode}
                                Catch bex As BusinessException
                                    lResult = New QuantityCalculationValidationResult() With {.InfoFieldNodeNumber = aInfoFieldNodeNumber, .ErrorMessage = bex.Message}
                                End Try

                                lInfoCard = lInfoCardInstance
                            ' Yield follows the same steps as ConversionFactor: item conversion
                            ' quantity first, then the header totals.
                            Case "Yield"
                                BillOfMaterialAutoCalculation.CalculateBomItemConversionQuantity(aModifiedBomItem.Identifier.Value, lInfoField)
                                Try
                                    BillOfMaterialAutoCalculation.CalculateBomHeaderQuantities(lInfoField)
                                Catch ae As CalculationException
                                    lResult = New QuantityCalculationValidationResult() With {.InfoFieldNodeNumber = aInfoFieldNodeNumber, .ErrorCode = ae.ErrorCode}
                                Catch bex As BusinessException
                                    lResult = New QuantityCalculationValidationResult() With {.InfoFieldNodeNumber = aInfoFieldNodeNumber, .ErrorMessage = bex.Message}
                                End Try

                                lInfoCard = lInfoCardInstance
                            ' A unit change on an item only recomputes the header quantities; the
                            ' item's conversion quantity is not recomputed here.
                            Case "Unit"
                                Try
                                    BillOfMaterialAutoCalculation.CalculateBomHeaderQuantities(lInfoField)
                                Catch ex As CalculationException
                                    lResult = New QuantityCalculationValidationResult() With {.InfoFieldNodeNumber = aInfoFieldNodeNumber, .ErrorCode = ex.ErrorCode}
                                End Try
                                lInfoCard = lInfoCardInstance

                            Case "ToUnit"

                                Try
                                    BillOfMaterialAutoCalculation.CalculateBomHeaderQuantities(lInfoField)
                                Catch ex As CalculationException
                                    lResult = New QuantityCalculationValidationResult() With {.InfoFieldNodeNumber = aInfoFieldNodeNumber, .ErrorCode = ex.ErrorCode}
                                End Try

                                lInfoCard = lInfoCardInstance

                        End Select

                    Next
                    'Recalculate BOM quantities on item removal
                    If aBomAction.Type.Equals(BomActionType.RemoveBomItem) Then
                        ' On a removal the header is recomputed once more after the loop. This
                        ' check sits inside the ModifiedBomItems test, so it runs only when that
                        ' list is present.
                        Try
                            BillOfMaterialAutoCalculation.CalculateBomHeaderQuantities(lInfoField)
                        Catch ex As CalculationException
                            lResult = New QuantityCalculationValidationResult() With {.InfoFieldNodeNumber = aInfoFieldNodeNumber, .ErrorCode = ex.ErrorCode}
                        End Try
                        lInfoCard = lInfoCardInstance
                    End If
                End If

            Finally
                CType(lInfoCardInstance, IHasChangeTracking).ChangeTrackingEnabled = False
                For Each lTrackedInfoField As IHasChangeTracking In lInfoCardInstance.InfoFields.Cast(Of IHasChangeTracking)()
                    lTrackedInfoField.ChangeTrackingEnabled = False
                    CType(lTrackedInfoField, ISynchronizable).DataLayerSyncronizationEnabled = True
                Next
                CType(lInfoCardInstance, ISynchronizable).DataLayerSyncronizationEnabled = True

                Session.SaveChangesDisabled = False
            End Try

            ' Returns the card and the validation result together. The card is Nothing when no
            ' listed property was handled, and the result keeps ErrorCode -1 when no calculation
            ' failed.
            Return (lInfoCard, lResult)

        End Function

        ''' <summary>Implements actions to be done after PPSG edited.</summary>
        ''' <param name="aInfoFieldId">       Infofield ID. </param>
        ''' <param name="aInfoFieldNodeNumber"> Infofield Node Number. </param>
        ''' <param name="aInfoCardId"> Infocard ID. </param>
        ''' <param name="aInfoCardNodeNumber"> Infocard Node Number. </param>
        ''' <param name="aPPSGAction">        The action performed. </param>
        ''' <param name="aRootDTO">           the Root DTO. </param>
        ''' <returns> Returns a core Infocard.</returns>
        Public Function FillRelatedInfoFieldsOnPPSGEdit(aInfoFieldId As Decimal, aInfoFieldNodeNumber As Decimal, aInfoCardId As Decimal?, aInfoCardNodeNumber As Decimal?, aPPSGAction As PPSGAction, ByVal aRootDTO As RnD.BusinessLayer.Interfaces.Model.Interfaces.IHasInfoCards) As IInfoCard
            ' Parameter specifications are identified by Sequence, which is what the action's
            ' Identifier is compared with for cell edits, additions and order changes.
            Dim lInfoCardDTO = aRootDTO.InfoCards.FirstOrDefault(Function(x As InfoCardFullDTO) x.ID.Value = aInfoCardId.Value AndAlso x.InfoCardNodeNumber.Value = aInfoCardNodeNumber.Value)
            Dim lInfoFieldDTO As InfoFieldFullDTO = lInfoCardDTO.InfoFields.First(Function(x As InfoFieldFullDTO) x.ID.Value = aInfoFieldId AndAlso x.InfoFieldNodeNumber.Value = aInfoFieldNodeNumber)
            Dim lDvi = Session.Context.RndvIe.FindFast(Session.Context, lInfoFieldDTO.ID, lInfoFieldDTO.ObjectVersion)

            If (lDvi Is Nothing) Then
                Throw New BusinessException(GetTranslatedException("InfoFieldNotFound"))
            End If

            ' Resolved as IPostPPSGEditAction, so the field's POSTACTION_CF must name a function
            ' of that kind.
            Dim lCustomFunction As IPostPPSGEditAction = CustomFunctionResolver.GetCustomFunction(Of IPostPPSGEditAction)(lDvi.POSTACTION_CF)

            If (lCustomFunction Is Nothing) Then
                Throw New BusinessException(String.Format(GetTranslatedException("NoCustomFunction"), lDvi.POSTACTION_CF))
            End If


            Dim lCustomizationObject As ICustomizationObject = Session.CustomizationObjectFactory.BusinessLayerAPI.GetCustomizationObject(aRootDTO)
            'make infocard instance with customization object so that user-defined functions are present also
            Dim lInfoCardInstance As IInfoCard = Session.CustomizationObjectFactory.BusinessLayerAPI.GetInfoCardInstance(lInfoCardDTO, lCustomizationObject)

            'disable data layer sync
            Session.SaveChangesDisabled = True

            'disable change tracking for entities
            CType(lInfoCardInstance, ISynchronizable).DataLayerSyncronizationEnabled = False
            CType(lInfoCardInstance, IHasChangeTracking).ChangeTrackingEnabled = True
            For Each lTrackedInfoField As IHasChangeTracking In lInfoCardInstance.InfoFields.Cast(Of IHasChangeTracking)()
                lTrackedInfoField.ChangeTrackingEnabled = True
                CType(lTrackedInfoField, ISynchronizable).DataLayerSyncronizationEnabled = False
            Next

            Dim lInfoField = lInfoCardInstance.InfoFields.FirstOrDefault(Function(x) x.ID.Value = aInfoFieldId AndAlso x.InfoFieldNodeNumber.Value = aInfoFieldNodeNumber)
            Dim lInfoCard As IInfoCard = Nothing
            Try
                ' A Type with no matching Case runs no callback and the method returns Nothing.
                Select Case aPPSGAction.Type
                    Case PPSGActionType.ItemCellEdit
                        Dim lModifiedPPSG = aPPSGAction.ModifiedPPSGs.First()
                        ' Only the first modified entry is used; First throws when no
                        ' specification's Sequence equals its Identifier.
                        Dim lParameterSpecification = lInfoField.PPSG.ParameterSpecifications.First(Function(x) x.Sequence.Equals(lModifiedPPSG.Identifier))
                        ' With an AttributeID the callback receives that attribute object;
                        ' otherwise it receives the edited property's name.
                        If lModifiedPPSG.AttributeID.HasValue Then
                            Dim lAttribute = lParameterSpecification.Attributes.First(Function(x) x.ID.Value = lModifiedPPSG.AttributeID.Value)
                            Using New CustomCodeStopwatchScope(Session, lCustomFunction)
                                lInfoCard = lCustomFunction.OnPPSGItemEdited(lParameterSpecification, lAttribute, lInfoField, lInfoCardInstance)
                            End Using
                        Else
                            lInfoCard = lCustomFunction.OnPPSGItemEdited(lParameterSpecification, lModifiedPPSG.Property, lInfoField, lInfoCardInstance)
                        End If

                    Case PPSGActionType.AddItem
                        ' Distinct collapses repeated identifiers, and the Where keeps the
                        ' specifications' own order; identifiers with no match are dropped.
                        Dim lModifiedPPSGs = aPPSGAction.ModifiedPPSGs.Select(Function(x) x.Identifier.Value).Distinct()
                        Dim lAddedPPSGs = lInfoField.PPSG.ParameterSpecifications.Where(Function(x) lModifiedPPSGs.Contains(x.Sequence)).ToList()
                        Using New CustomCodeStopwatchScope(Session, lCustomFunction)
                            lInfoCard = lCustomFunction.OnPPSGItemsAdded(lAddedPPSGs, lInfoField, lInfoCardInstance)
                        End Using
                    Case PPSGActionType.RemoveItem
                        Dim lModifiedPPSG = aPPSGAction.ModifiedPPSGs.First()
                        ' The removed specification is rebuilt from the FullObject carried in the
                        ' action, not looked up on the card.
                        Dim lRemovedPPSG = Session.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of IParameterSpecification)(lModifiedPPSG.FullObject)
                        Using New CustomCodeStopwatchScope(Session, lCustomFunction)
                            lInfoCard = lCustomFunction.OnPPSGItemRemoved(lRemovedPPSG, lInfoField, lInfoCardInstance)
                        End Using
                    Case PPSGActionType.ItemOrderChange
                        Dim lModifiedPPSG = aPPSGAction.ModifiedPPSGs.First()
                        Dim lMovedPPSG As IParameterSpecification = Nothing
                        ' Positions here are one-based: with specifications S1, S2, S3 and S3
                        ' moved, lIndex reaches 3. With no match the moved item is Nothing and
                        ' lIndex is the count plus one. Components use zero-based positions and
                        ' BOM items steps of ten, so each callback receives a different scale.
                        Dim lIndex = 1
                        For Each lPPSG In lInfoField.PPSG.ParameterSpecifications
                            If (lPPSG.Sequence = lModifiedPPSG.Identifier) Then
                                lMovedPPSG = lPPSG
                                Exit For
                            Else
                                lIndex += 1
                            End If
                        Next
                        Using New CustomCodeStopwatchScope(Session, lCustomFunction)
                            lInfoCard = lCustomFunction.OnItemOrderChanged(lMovedPPSG, lIndex, lInfoField, lInfoCardInstance)
                        End Using
                End Select

            Catch ex As Exception
                ' Logged with the original exception and rethrown as a translated
                ' BusinessException naming IPostPPSGEditAction.
                Dim lErrorMessage = String.Format("Custom function invocation '{0}' of type '{1}' failed!", lDvi.POSTACTION_CF, GetType(IPostPPSGEditAction).Name)
                Log.Error(lErrorMessage, ex)
                Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionInvocationFailed"), lDvi.POSTACTION_CF, GetType(IPostPPSGEditAction).Name))
            Finally
                ' Restores the same flags as every other path, ending with saving re-enabled.
                CType(lInfoCardInstance, IHasChangeTracking).ChangeTrackingEnabled = False
                For Each lTrackedInfoField As IHasChangeTracking In lInfoCardInstance.InfoFields.Cast(Of IHasChangeTracking)()
                    lTrackedInfoField.ChangeTrackingEnabled = False
                    CType(lTrackedInfoField, ISynchronizable).DataLayerSyncronizationEnabled = True
                Next
                CType(lInfoCardInstance, ISynchronizable).DataLayerSyncronizationEnabled = True

                Session.SaveChangesDisabled = False
            End Try

            ' Nothing when no Case matched or when the callback returned Nothing.
            Return lInfoCard


        End Function
    End Class

End Namespace
