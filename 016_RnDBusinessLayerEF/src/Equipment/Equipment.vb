' Reads equipment data for the business layer: full and header DTOs, currency and category lists,
' constants by equipment type, and child equipments. It also returns the equipment assignable to a
' method or method cell, as chosen by a configurable custom function. All queries use the context
' of the Session inherited from BusinessObject. Sub-collections are delegated to the lazily
' created managers in the other part of this partial class. The custom-function results are
' converted back to DTOs and then enriched with location and SOP data read from the context.
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.StatusEngine
Imports RnD.BusinessLayer.EF.Utilities
Imports System.Transactions
Imports RnD.BusinessLayer.EF.Stubs
Imports LorriVio.Logger
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.EF.Map
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.AccessRight
Imports RnD.BusinessLayer.EF.Authorization
Imports RnD.BusinessLayer.EF.EquipmentType
Imports RnD.Common.Exceptions
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF.Comment

Namespace Equipment
Partial Public Class Equipment
    Inherits BusinessObject
    Implements RnD.BusinessLayer.Interfaces.Equipment.IEquipment
    ''' <summary>
    ''' This logger is shared by the whole type and records failed custom-function calls and missing
    ''' entities.
    ''' </summary>
    Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(Equipment))

    ''' <summary>
    ''' Every query and every manager in this class works through the session passed in here.
    ''' </summary>
    Friend Sub New(ByVal aSession As ISession(Of RnD.Model.EF.RnDConnection))
        MyBase.New(aSession)
    End Sub

    ''' <summary>
    ''' Gets the <see cref="EquipmentFullDTO"/> with the provided id and version.
    ''' </summary>
    ''' <param name="aEquipmentId">The Equipment id.</param>
    ''' <param name="aVersion">The Equipment version.</param>
    ''' <returns>The <see cref="EquipmentFullDTO"/> with the provided id.</returns>
    ''' <exception cref="BusinessException">Thrown when:
    ''' <list type="bullet">
    '''     <item>Equipment does not exist.</item>
    ''' </list>
    ''' </exception>
    Public Function GetFull(aEquipmentId As Decimal, aVersion As Decimal) As EquipmentFullDTO Implements RnD.BusinessLayer.Interfaces.Equipment.IEquipment.GetFull
        Dim lId As New With {.EquipmentId = aEquipmentId, .Version = aVersion}

        ' Queried with Where/FirstOrDefault rather than FindFast. A missing row throws
        ' EquipmentNotFound, formatted with the ID.
        Dim lEquipment As RndvEq = Session.Context.RndvEq.Where(Function(lEq) lEq.EQ = lId.EquipmentId AndAlso lEq.VERSION = lId.Version).Select(Function(lEq) lEq).FirstOrDefault()

        If lEquipment Is Nothing Then
            Throw New BusinessException(String.Format(GetTranslatedException("EquipmentNotFound"), lId.EquipmentId))
        End If

        Dim lEquipmentDTO As New EquipmentFullDTO
        CustomMapper.Map(lEquipment, lEquipmentDTO)

        If lEquipmentDTO Is Nothing Then
            Return Nothing
        End If

        ' Each part is loaded by its own manager using the ID and version. Equipment types take
        ' the mapped DTO instead, and translations and localizable properties are derived from
        ' that DTO.
        lEquipmentDTO.AccessRights = AccessRights.GetHeaders(lId.EquipmentId, lId.Version)

        lEquipmentDTO.EquipmentTypes = EquipmentTypes.GetAssignedEquipmentTypes(lEquipmentDTO)
        lEquipmentDTO.Attributes = Attributes.FormatAttributeValues(Attributes.GetHeaders(lId.EquipmentId, lId.Version).ToList)
        lEquipmentDTO.Interventions = Interventions.GetHeaders(lId.EquipmentId, lId.Version)
        lEquipmentDTO.Constants = Constants.GetAssignedConstants(lId.EquipmentId, lId.Version)
        lEquipmentDTO.Equipments = EquipmentEquipments.GetAssignedEquipments(lId.EquipmentId, lId.Version)
        lEquipmentDTO.Translations = MultiLanguage.GetTranslations(lEquipmentDTO)
        lEquipmentDTO.LocalizableProperties = MultiLanguage.GetProperties(lEquipmentDTO)
        ' Measurement ranges are projected directly from the context with the mapper's
        ' RndvEqMr_Dto projection.
        lEquipmentDTO.MeasurementRanges = Session.Context.RndvEqMr.Where(Function(x) x.EQ = lId.EquipmentId AndAlso x.VERSION = lId.Version).Select(CustomMapper.RndvEqMr_Dto).ToList()
        lEquipmentDTO.AssignedDocument = SopDocumentAssigner.GetSOPDocument(lId.EquipmentId, lId.Version)

        Return lEquipmentDTO
    End Function

    ''' <summary>
    ''' Gets the equipment header with the specified id, verison.
    ''' </summary>
    ''' <param name="aEquipmentId">The id of Equipment.</param>
    ''' <param name="aEquipmentVersion">The version of Equipment.</param>
    ''' <returns>The <see cref="EquipmentHeaderDTO"/> with the specified id, version.</returns>
    ''' <exception cref="BusinessException">Thrown when:
    ''' <list type="bullet">
    '''     <item>Equipment does not exist.</item>
    ''' </list>
    ''' </exception>
    Public Function GetHeader(aEquipmentId As Decimal, aEquipmentVersion As Decimal) As EquipmentHeaderDTO Implements RnD.BusinessLayer.Interfaces.Equipment.IEquipment.GetHeader
        ' Loads only the header; no sub-collections are filled. A missing row throws
        ' EquipmentNotFound.
        Dim lEquipment = Session.Context.RndvEq.FindFast(Session.Context, aEquipmentId, aEquipmentVersion)

        If lEquipment Is Nothing Then
            Throw New BusinessException(String.Format(GetTranslatedException("EquipmentNotFound"), aEquipmentId))
        End If

        Dim lEquipmentHeaderDTO As New EquipmentHeaderDTO
        CustomMapper.Map(lEquipment, lEquipmentHeaderDTO)

        Return lEquipmentHeaderDTO
    End Function

    ''' <summary>
    ''' Returns the Currency which could be assigned for Equipment.
    ''' </summary>
    ''' <returns>The Currency which could be assigned for Equipment - <see cref="CurrencyDTO"/>.</returns>
    Public Function GetCurrency() As List(Of CurrencyDTO) Implements RnD.BusinessLayer.Interfaces.Equipment.IEquipment.GetCurrency
        ' Returns every currency row unfiltered; the query runs when ToList is called.
        Return (From lCurrency In Session.Context.RndvCurrency
                Select New CurrencyDTO With {
                    .Currency = lCurrency.CURRENCY,
                    .IsDefault = lCurrency.IS_DEFAULT,
                    .Rounding = lCurrency.ROUNDING,
                    .Conversion = lCurrency.CONVERSION}).ToList
    End Function

    ''' <summary>
    ''' Returns the Category which could be assigned for Equipments.
    ''' </summary>
    ''' <returns>The list of Equipments categories <see cref="CategoryDTO"/>.</returns>
    Public Function GetCategory() As List(Of CategoryDTO) Implements RnD.BusinessLayer.Interfaces.Equipment.IEquipment.GetCategory
        ' Returns every equipment category row, with its code and description.
        Return (From lCategory In Session.Context.RndvEqCat
                Select New CategoryDTO With {
                      .Category = lCategory.CATEGORY,
                      .Description = lCategory.DESCRIPTION}).ToList
    End Function

    ''' <summary>
    ''' Returns that Equipments which could be assigned for <see cref="Method"/>.
    ''' </summary>
    ''' <param name="aMethodId">The <paramref name="aMethodId"/>.</param>
    ''' <returns>The <see cref="EquipmentHeaderDTO"/>.</returns>
    Public Function GetEquipments(aMethodId As MethodHeaderDTO) As IEnumerable(Of EquipmentHeaderDTO) Implements RnD.BusinessLayer.Interfaces.Equipment.IEquipment.GetEquipments
        ' The custom function is resolved by name and is required. Without it, the call throws
        ' CustomizationFunction instead of returning an empty list.
        Dim lEquipmentsForMethod = CustomFunctionResolver.GetCustomFunction(Of CustomFunctionTypes.IEquipmentsForMethod)("EquipmentsForMethod")
        If lEquipmentsForMethod Is Nothing Then
            Throw New BusinessException(String.Format(GetTranslatedException("CustomizationFunction"), "EquipmentsForMethod"))
        End If
        Dim lMethod As RndvScMe = Session.Context.RndvScMe.FindFast(Session.Context, aMethodId.SampleId, aMethodId.ParameterGroup, aMethodId.ParameterGroupNode,
                                                                    aMethodId.Parameter, aMethodId.ParameterNode, aMethodId.ID, aMethodId.MethodNode)
        Dim lMethodDto As New MethodHeaderDTO
        CustomMapper.Map(lMethod, lMethodDto)
        ' The custom code receives a customization object built from the mapped method DTO, not
        ' the entity itself.
        Dim lCustomMethod = CType(Session.CustomizationObjectFactory.BusinessLayerAPI.GetCustomizationObject(lMethodDto), RnD.Model.IMethod)

        ' Data-layer synchronization is switched off only while the custom function runs. It is
        ' switched back on once the call returns normally.
        lCustomMethod.DataLayerSyncronizationEnabled = False

        Dim lAssignableEquipments As IEnumerable(Of RnD.Model.IEquipment)
        Try
            ' The stopwatch scope wraps the custom call. Any exception from the call is logged
            ' with the original exception and rethrown as a CustomFunctionInvocation
            ' BusinessException.
            Using lScope As New CustomCodeStopwatchScope(Session, lEquipmentsForMethod)
                lAssignableEquipments = lEquipmentsForMethod.GetEquipmentsForMethod(lCustomMethod)
            End Using
        Catch lEx As Exception
            Dim lLogMessage = String.Format("Custom function '{0}' invocation failed!", "EquipmentsForMethod")
            Log.Error(lLogMessage, lEx)
            Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionInvocation"), "EquipmentsForMethod"))
        End Try

        lCustomMethod.DataLayerSyncronizationEnabled = True

        ' A Nothing result from the custom function is passed on as Nothing, not as an empty
        ' sequence.
        If lAssignableEquipments Is Nothing Then
            Return Nothing
        End If
        Dim lEquipments = lAssignableEquipments.Select(Function(lItem)
                                                           ' Each assignable item is converted into an
                                                           ' EquipmentFullDTO through the customization API.
                                                           Return Me.Session.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of EquipmentFullDTO)(lItem)
                                                       End Function).ToList()

        ' Items without an ID or version keep their converted values. For the others, HasSOP
        ' reflects whether an SOP link exists, and LO is copied from the entity. IsLocationActive
        ' is Null when the entity has no RndvLo.
        For Each lEquipment In lEquipments
            If lEquipment.ID IsNot Nothing AndAlso lEquipment.ObjectVersion IsNot Nothing Then
                lEquipment.HasSOP = SopDocumentAssigner.GetSOPDocument(lEquipment.ID.Value, lEquipment.ObjectVersion.Value) IsNot Nothing
                Dim lRndvEq As RndvEq = Session.Context.RndvEq.FindFast(Session.Context, lEquipment.ID.Value, lEquipment.ObjectVersion.Value)
                If lRndvEq IsNot Nothing Then
                    lEquipment.IsLocationActive = If(lRndvEq.RndvLo IsNot Nothing, lRndvEq.RndvLo.ACTIVE, NullableBool.Null)
                    lEquipment.Location = lRndvEq.LO
                End If
            End If
        Next

        Return lEquipments.AsEnumerable
    End Function

    ''' <summary>
    ''' Returns that Equipments which could be assigned for <see cref="MethodCell"/>.
    ''' </summary>
    ''' <param name="aMethodCellId">The <paramref name="aMethodCellId"/>.</param>
    ''' <returns>The <see cref="EquipmentHeaderDTO"/>.</returns>
    Public Function GetEquipments(aMethodCellId As MethodCellHeaderDTO) As IEnumerable(Of EquipmentHeaderDTO) Implements RnD.BusinessLayer.Interfaces.Equipment.IEquipment.GetEquipments
        ' Follows the same flow as the method overload, but uses the cell's customization object
        ' and the EquipmentsForMethodCell function. HasSOP is not filled here.
        Dim lEquipmentsForMethodCell = CustomFunctionResolver.GetCustomFunction(Of CustomFunctionTypes.IEquipmentsForMethodCell)("EquipmentsForMethodCell")
        If lEquipmentsForMethodCell Is Nothing Then
            Throw New BusinessException(String.Format(GetTranslatedException("CustomizationFunction"), "EquipmentsForMethodCell"))
        End If
        ' The cell key is the seven method key parts plus CellId.
        Dim lMethodCell As RndvScMeCell = Session.Context.RndvScMeCell.FindFast(Session.Context, aMethodCellId.SampleId, aMethodCellId.ParameterGroup,
                                                                                aMethodCellId.ParameterGroupNode, aMethodCellId.Parameter, aMethodCellId.ParameterNode,
                                                                                aMethodCellId.Method, aMethodCellId.MethodNode, aMethodCellId.CellId)

        Dim lMethodCellDto As New MethodCellHeaderDTO
        CustomMapper.Map(lMethodCell, lMethodCellDto)
        Dim lCustomMethodCell = CType(Session.CustomizationObjectFactory.BusinessLayerAPI.GetCustomizationObject(lMethodCellDto), RnD.Model.IMethodCell)

        lCustomMethodCell.DataLayerSyncronizationEnabled = False

        Dim lAssignableEquipments As IEnumerable(Of RnD.Model.IEquipment)
        Try
            Using lScope As New CustomCodeStopwatchScope(Session, lEquipmentsForMethodCell)
                lAssignableEquipments = lEquipmentsForMethodCell.GetEquipmentsForMethodCell(lCustomMethodCell)
            End Using
        Catch lEx As Exception
            Dim lLogMessage = String.Format("Custom function '{0}' invocation failed!", "EquipmentsForMethodCell")
            Log.Error(lLogMessage, lEx)
            Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionInvocation"), "EquipmentsForMethodCell"))
        End Try

        lCustomMethodCell.DataLayerSyncronizationEnabled = True

        If lAssignableEquipments Is Nothing Then
            Return Nothing
        End If
        Dim lEquipments = lAssignableEquipments.Select(Function(lAssignableEquipment)
                                                           Return Me.Session.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of EquipmentFullDTO)(lAssignableEquipment)
                                                       End Function).ToList()

        For Each lEquipment In lEquipments
            If lEquipment.ID IsNot Nothing AndAlso lEquipment.ObjectVersion IsNot Nothing Then
                Dim lRndvEq As RndvEq = Session.Context.RndvEq.FindFast(Session.Context, lEquipment.ID.Value, lEquipment.ObjectVersion.Value)
                If lRndvEq IsNot Nothing Then
                    lEquipment.IsLocationActive = If(lRndvEq.RndvLo IsNot Nothing, lRndvEq.RndvLo.ACTIVE, NullableBool.Null)
                    lEquipment.Location = lRndvEq.LO
                End If
            End If
        Next

        Return lEquipments
    End Function

    ''' <summary>
    ''' Gets the Equipment Constant values which are linked with the specified Equipment Types.
    ''' </summary>
    ''' <param name="aEquipmentTypes">The Equipment Types.</param>
    ''' <returns>The Equipment Constants.</returns>
    Public Function GetEquipmentConstants(aEquipmentTypes As List(Of EquipmentTypeLinkDTO)) As List(Of String) Implements RnD.BusinessLayer.Interfaces.Equipment.IEquipment.GetEquipmentConstants
        ' For each given type, collects the constants of every equipment linked to it, then
        ' returns the distinct constant names. For example, two linked equipments that both carry
        ' the same constant yield that constant once.
        Dim lEquipmentConstants As New List(Of EquipmentConstantDTO)
        For Each lEquipmentType In aEquipmentTypes
            Dim lLinkedRndvEqTp As RndvEqTp = Session.Context.RndvEqTp.FindFast(Session.Context, lEquipmentType.EQ_TP)
            For Each lLinkedEquipmentEquipmentType In lLinkedRndvEqTp.RndvEqEqTp
                lEquipmentConstants.AddRange(Constants.GetAssignedConstants(lLinkedEquipmentEquipmentType.EQ, lLinkedEquipmentEquipmentType.VERSION))
            Next
        Next
        Return lEquipmentConstants.Select(Function(x) x.Constant).Distinct.ToList
    End Function

    ''' <summary>
    ''' Returns the Equipments which are linked with the provided Equipment as child.
    ''' </summary>
    ''' <param name="aEquipmentId">The Equipment ID.</param>
    ''' <param name="aEquipmentVersion">The Equipment Version.</param>
    ''' <returns>The linked Equipments.</returns>
    Public Function GetChildEquipmentHeaders(aEquipmentId As Decimal?, aEquipmentVersion As Decimal?) As IQueryable(Of EquipmentFullDTO) Implements RnD.BusinessLayer.Interfaces.Equipment.IEquipment.GetChildEquipmentHeaders
        ' Finds link rows whose EQ and VERSION match the parent. Each child is then loaded by
        ' EQ_CHILD and EQ_CHILD_VERSION and mapped together with its formatted attributes.
        Dim lId As New With {.EquipmentId = aEquipmentId, .Version = aEquipmentVersion}

        Dim lEquipments = Session.Context.RndvEqEq.Where(Function(lEq) lEq.EQ = lId.EquipmentId And lEq.VERSION = lId.Version)

        Dim lList As New List(Of EquipmentFullDTO)
        For Each lEquipment In lEquipments
            Dim lEquipmentDto As New EquipmentFullDTO
            CustomMapper.Map(Session.Context.RndvEq.FindFast(Session.Context, lEquipment.EQ_CHILD, lEquipment.EQ_CHILD_VERSION), lEquipmentDto)
            lEquipmentDto.Attributes = Attributes.FormatAttributeValues(Attributes.GetHeaders(lEquipment.EQ_CHILD, lEquipment.EQ_CHILD_VERSION).ToList)
            lList.Add(lEquipmentDto)
        Next

        ' The list is fully built before AsQueryable, so any further query operators run in memory
        ' rather than against the database.
        Return lList.AsQueryable
    End Function
End Class
End Namespace
