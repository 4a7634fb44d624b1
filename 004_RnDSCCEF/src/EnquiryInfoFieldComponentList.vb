' Copies component rows into an enquiry info field, reads an info field's components back as full
' DTOs, and applies edits by comparing a new component list with an old one. CreateComponentList
' reserves a new id for every source row before mapping any of them, so parent links can be
' redirected to the copies. GetComponentList loads the stored rows, fills each one in from the
' component master, allergens and attribute headers, and sorts the result by order number.
' UpdateComponents adds or updates each new DTO and removes its match from the old list, then
' deletes whatever is left in the old list. The component, assembler, allergen and attribute
' helpers are created on first use and share this object's Session.
Imports RnD.Common.Enums
Imports RnD.Model.EF.ExtensionMethods

Public Class EnquiryInfoFieldComponentList
  Inherits BusinessLayer.EF.Base.BusinessObject

  Implements BusinessLayer.Interfaces.SCC.ComponentList.IEnquiryInfoFieldComponentList

  Public Sub New(aSession As BusinessLayer.EF.Interfaces.ISession(Of Model.EF.RnDConnection))
    MyBase.New(aSession)
  End Sub

  ''' <summary>
  ''' Source rows are the RndvSpIiComp rows sharing aExistingIi's SP and SP_VERSION. Each becomes an
  ''' RndvEnIiComp for aInfoFielld marked HistoryDown, and its attributes and allergens are copied
  ''' using the same map from old ids to new ones. If no rows match, nothing is added.
  ''' </summary>
  Friend Sub CreateComponentList(aExistingIi As Model.EF.RndvSpIi, aInfoFielld As Model.EF.RndvEnIi)
    Dim lComponents As IQueryable(Of Model.EF.RndvSpIiComp)

    ' This stays a query: Any and each of the loops below run it against the database again.
    lComponents = (From x In
                 Session.Context.RndvSpIiComp Where
                   x.SP = aExistingIi.SP AndAlso
                   x.SP_VERSION = aExistingIi.SP_VERSION)

    If lComponents.Any Then
      ' Maps each row's old UNIQUE_ID to its old parent id. Rows without a parent are left out, so
      ' a key here means the row has a parent. Dictionary.Add throws if two rows share a
      ' UNIQUE_ID.
      Dim lParentComponentUniqueKeys As New Dictionary(Of Nullable(Of Decimal), Nullable(Of Decimal))

      For Each vFreezingComp In lComponents
        If vFreezingComp.PARENT_IDENTIFIER.HasValue Then
          lParentComponentUniqueKeys.Add(vFreezingComp.UNIQUE_ID, vFreezingComp.PARENT_IDENTIFIER)
        End If
      Next

      Dim lNewParentComponentUniqueKeys As New Dictionary(Of Nullable(Of Decimal), Nullable(Of Decimal))

      For Each vFreezingComp In lComponents
        ' Takes one new sequence value for each source row, keyed by its old UNIQUE_ID. The
        ' attribute and allergen copies below receive this map as well.
        lNewParentComponentUniqueKeys.Add(vFreezingComp.UNIQUE_ID, SequenceGenerator.GetSequence(Of Model.EF.RndvEnIiComp)())
      Next

      For Each vFreezingComp In lComponents
        Dim lNewComponent As Model.EF.RndvEnIiComp

        lNewComponent = EnquiryComponentAssembler.Map(vFreezingComp, aInfoFielld)

        ' The old parent must be one of the same SP rows. Otherwise the lookup of its new id
        ' throws KeyNotFoundException.
        If lParentComponentUniqueKeys.ContainsKey(vFreezingComp.UNIQUE_ID) Then
          lNewComponent.UNIQUE_ID = lNewParentComponentUniqueKeys(vFreezingComp.UNIQUE_ID).Value

          ' Every new id is reserved before this loop, so the parent's new id is found in any
          ' order. For example, with parent 10 copied as 501, child 11 gets
          ' PARENT_IDENTIFIER 501.
          lNewComponent.PARENT_IDENTIFIER = lNewParentComponentUniqueKeys(lParentComponentUniqueKeys(vFreezingComp.UNIQUE_ID))
        Else
          ' Reserved before this loop even without a parent, so children of this component can
          ' find its new id.
          lNewComponent.UNIQUE_ID = lNewParentComponentUniqueKeys(vFreezingComp.UNIQUE_ID).Value
        End If

        lNewComponent.WHAT = RnD.Common.Enums.What.HistoryDown.ToString
        Session.Context.RndvEnIiComp.AddFast(Session.Context, lNewComponent)

        'Copy attributes
        EnquiryComponentAttributes.CreateEnquiryComponentAttributes(lNewComponent, vFreezingComp, lNewParentComponentUniqueKeys)

        'Copy allergens
        EnquiryComponentAllergens.CreateEnquiryComponentAllergens(lNewComponent, vFreezingComp, lNewParentComponentUniqueKeys)
      Next
    End If
  End Sub

  ''' <summary>
  ''' Created with the session on the first read, then reused for the rest of this instance's life.
  ''' </summary>
  Private ReadOnly Property Component As Belmebex.EF.Component.Component
    Get
      If mComponent Is Nothing Then
        mComponent = New Belmebex.EF.Component.Component(Session)
      End If
      Return mComponent
    End Get
  End Property

  Private ReadOnly Property EnquiryComponentAssembler As EnquiryComponentAssembler
    Get
      If _mEnquiryComponentAssembler Is Nothing Then
        _mEnquiryComponentAssembler = New EnquiryComponentAssembler
      End If
      Return _mEnquiryComponentAssembler
    End Get
  End Property

  Private ReadOnly Property EnquiryComponentAllergens As EnquiryComponentAllergens
    Get
      If mComponentAllergens Is Nothing Then
        mComponentAllergens = New EnquiryComponentAllergens(Session)
      End If

      Return mComponentAllergens
    End Get
  End Property

  Private ReadOnly Property EnquiryComponentAttributes As EnquiryComponentAttributes
    Get
      If mComponentAttributes Is Nothing Then
        mComponentAttributes = New EnquiryComponentAttributes(Session)
      End If

      Return mComponentAttributes
    End Get
  End Property

  ''' <summary>
  ''' Each stored row for the enquiry, info card node and info field node is turned into the
  ''' component master's full DTO. That DTO is then overwritten with the row's quantity, ids and
  ''' order number, and with the info field's format.
  ''' </summary>
  Friend Function GetComponentList(aEnquiryId As Decimal, aInfoCardNode As Decimal, aInfoFieldDTO As BusinessLayer.Interfaces.Model.InfoFieldFullDTO) As List(Of BusinessLayer.Interfaces.Belmebex.Model.ComponentFullDTO)
    Dim vComponents As New List(Of BusinessLayer.Interfaces.Belmebex.Model.ComponentFullDTO)
    Dim lComponents As List(Of Model.EF.RndvEnIiComp)

    ' ToList runs the query once, so the loop below works on rows already in memory.
    lComponents = (From x In Session.Context.RndvEnIiComp
                       Where (x.EN = aEnquiryId AndAlso
                              x.ICNODE = aInfoCardNode AndAlso
                              x.IINODE = aInfoFieldDTO.InfoFieldNodeNumber)).
                      ToList

    For Each vComp In lComponents
      ' A row whose related RndvComp is missing stops the whole read with InconsistencyException,
      ' naming the row's CP and CP_VERSION.
      If vComp.RndvComp Is Nothing Then
        Throw New BusinessLayer.EF.Exceptions.InconsistencyException(String.Format(GetTranslatedException("EnquiryComponentNotFound"), vComp.CP, vComp.CP_VERSION))
      End If

      Dim vListItemComponent As BusinessLayer.Interfaces.Belmebex.Model.ComponentFullDTO
      vListItemComponent = Component.GetFull(vComp.CP, vComp.CP_VERSION)

      vListItemComponent.Format = aInfoFieldDTO.Format
      vListItemComponent.Quantity = vComp.QUANTITY
      vListItemComponent.Identifier = vComp.UNIQUE_ID
      vListItemComponent.ParentIdentifier = vComp.PARENT_IDENTIFIER
      vListItemComponent.OrderNumber = vComp.ORDER_NUMBER

      Dim vFormattedQuantity As RnD.Common.Model.FormattedValueDTO

      ' The quantity is turned into text using the info field's Format, and StringQuantity takes
      ' that text.
      vFormattedQuantity = ValueFormatter.FormatResult(vListItemComponent.Quantity, Nothing, vListItemComponent.Format)
      vListItemComponent.StringQuantity = vFormattedQuantity.StringValue

      'Allergens
      vListItemComponent.Allergens = EnquiryComponentAllergens.GetAdditionalAllergens(vListItemComponent.Identifier)

      'Attributes
      Dim vAttributes As IEnumerable(Of BusinessLayer.Interfaces.Model.AttributeDTO)

      vAttributes = EnquiryComponentAttributes.GetHeaders(vListItemComponent.Identifier).AsEnumerable

      ' Attributes are replaced only when at least one header exists; otherwise the DTO keeps the
      ' value GetComponentList received from GetFull.
      If vAttributes.Any Then
        vListItemComponent.Attributes = vAttributes
      End If

      vComponents.Add(vListItemComponent)
    Next

    ' OrderBy is stable, so components with equal OrderNumber stay in the order they were read.
    Return vComponents.OrderBy(Function(x) x.OrderNumber).ToList
  End Function

  ''' <summary>
  ''' The interface call simply forwards to the Friend method.
  ''' </summary>
  Private Function IEnquiryInfoFieldComponentList_GetComponentList(aEnquiryId As Decimal, aInfoCardNode As Decimal, aInfoFieldDTO As BusinessLayer.Interfaces.Model.InfoFieldFullDTO) As List(Of BusinessLayer.Interfaces.Belmebex.Model.ComponentFullDTO) Implements BusinessLayer.Interfaces.SCC.ComponentList.IEnquiryInfoFieldComponentList.GetComponentList
    Return GetComponentList(aEnquiryId, aInfoCardNode, aInfoFieldDTO)
  End Function

  ''' <summary>
  ''' aOldComponentList.Components is changed in place. Each old entry that matches a new Identifier
  ''' is removed, so after the first loop only the components to delete remain.
  ''' </summary>
  Friend Sub UpdateComponents(aInfoField As BusinessLayer.Interfaces.Model.InfoFieldDTO, aNewComponentList As BusinessLayer.Interfaces.Model.ComponentListFullDTO, aOldComponentList As BusinessLayer.Interfaces.Model.ComponentListFullDTO)
    'Verify and update sequences.
    BusinessLayer.EF.Common.SequenceCalculator.VerifyAndUpdateSequences(aNewComponentList.Components.AsEnumerable, True)

    Dim vCl As KellermanSoftware.CompareNetObjects.CompareLogic = BusinessLayer.EF.Utilities.CompareObjectsUtils.GetObjectComparer()
    Dim vComparisonResult As KellermanSoftware.CompareNetObjects.ComparisonResult = vCl.Compare(aNewComponentList.Components, aOldComponentList.Components)

    ' When the comparer reports no differences, the method returns before any add, update or
    ' delete.
    If Not vComparisonResult.Differences.Any Then
      Exit Sub
    End If

    For Each vNewComponentFullDTO In aNewComponentList.Components
      'If this is an update of an existing component
      Dim vOldComponentFullDTO As BusinessLayer.Interfaces.Belmebex.Model.ComponentFullDTO
      ' A new DTO with no matching old Identifier later gets an empty list as its old attributes.
      vOldComponentFullDTO = aOldComponentList.Components.FirstOrDefault(Function(aX) aX.Identifier = vNewComponentFullDTO.Identifier)

      Dim vExistingComponent As Model.EF.RndvEnIiComp
      ' Whether a row already exists in the database decides between add and update, whether or
      ' not an old DTO matched.
      vExistingComponent = Session.Context.RndvEnIiComp.FindFast(Session.Context, vNewComponentFullDTO.Identifier)

      If vOldComponentFullDTO IsNot Nothing Then
        ' Removing the match here is what keeps this component out of the delete loop.
        aOldComponentList.Components.Remove(vOldComponentFullDTO)
      End If

      If vExistingComponent Is Nothing Then
        'Add new component
        Dim vNewComponent As Model.EF.RndvEnIiComp

        vNewComponent = EnquiryComponentAssembler.CreateEnquiryComponent(aInfoField, vNewComponentFullDTO)
        Session.Context.RndvEnIiComp.Add(vNewComponent)

        vExistingComponent = vNewComponent
      Else
        'Update attributes
        EnquiryComponentAssembler.MapEnquiryComponentProperties(vNewComponentFullDTO, vExistingComponent)
        Session.Context.Entry(vExistingComponent).CurrentValues.SetValues(vExistingComponent)
      End If

      ' Allergens are rewritten for every component in the new list, changed or not.
      EnquiryComponentAllergens.UpdateAdditionalAllergens(vNewComponentFullDTO.Identifier, CType(vNewComponentFullDTO.Allergens, List(Of BusinessLayer.Interfaces.Belmebex.Model.AllergenDTO)))

      ' CType throws InvalidCastException if Attributes or Allergens does not hold a List at
      ' runtime.
      EnquiryComponentAttributes.Update(CType(vNewComponentFullDTO.Attributes, List(Of BusinessLayer.Interfaces.Model.AttributeDTO)), CType(If(vOldComponentFullDTO Is Nothing, New List(Of BusinessLayer.Interfaces.Model.AttributeDTO), vOldComponentFullDTO.Attributes), List(Of BusinessLayer.Interfaces.Model.AttributeDTO)), vExistingComponent)
    Next

    'Remove mappings to be deleted
    For Each vRemovedComponent In aOldComponentList.Components
      Dim vExistingComponent As Model.EF.RndvEnIiComp

      ' For each deleted component, allergens are cleared by passing Nothing. Attributes are
      ' compared with an empty new list so every old one goes, and then the row itself is removed.
      vExistingComponent = Session.Context.RndvEnIiComp.FindFast(Session.Context, vRemovedComponent.Identifier)

      EnquiryComponentAllergens.UpdateAdditionalAllergens(vRemovedComponent.Identifier, Nothing)

      EnquiryComponentAttributes.Update(New List(Of BusinessLayer.Interfaces.Model.AttributeDTO), CType(vRemovedComponent.Attributes, List(Of BusinessLayer.Interfaces.Model.AttributeDTO)), vExistingComponent)

      Session.Context.RndvEnIiComp.Remove(vExistingComponent)
    Next
  End Sub

  Private Sub IEnquiryInfoFieldComponentList_UpdateComponents(aInfoField As BusinessLayer.Interfaces.Model.InfoFieldDTO, aNewComponentList As BusinessLayer.Interfaces.Model.ComponentListFullDTO, aOldComponentList As BusinessLayer.Interfaces.Model.ComponentListFullDTO) Implements BusinessLayer.Interfaces.SCC.ComponentList.IEnquiryInfoFieldComponentList.UpdateComponents
    UpdateComponents(aInfoField, aNewComponentList, aOldComponentList)
  End Sub

  ''' <summary>
  ''' Backing fields for the properties above; each stays Nothing until its property is first read.
  ''' </summary>
  Private mComponent As Belmebex.EF.Component.Component
  Private _mEnquiryComponentAssembler As EnquiryComponentAssembler = Nothing
  Private mComponentAllergens As EnquiryComponentAllergens
  Private mComponentAttributes As EnquiryComponentAttributes
End Class
