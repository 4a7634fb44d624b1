' Manages the attribute rows (RndvSpIcAu) of a specification info card, keyed by SP, SP_VERSION,
' IC and ICNODE, and supplies the hooks that the AttributeInheriter base class calls when
' attributes flow down from a link object (RndvFrIp) and a configurational object (RndvIp). Reads
' merge rows already in the database with rows added to the change tracker but not yet saved.
' Assign and delete first confirm that the parent info card exists, then hand off to the base
' class's AddAttribute and RemoveAttribute. When the base class inserts an inherited attribute, it
' calls AddAttributeToDbSet, and GetSequenceNumber supplies the next AUSEQ. All changes stay in
' the session context, since nothing here calls save.
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Navigable
Imports _Interfaces = RnD.BusinessLayer.Interfaces
Imports ModelEF = RnD.Model.EF
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports System.Data.Entity
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.EF.Common
Imports RnD.Common
Imports RnD.Common.Interfaces

Namespace Specification

  ''' <summary>
  ''' The four generic arguments bind the base inheritance logic to the attribute row type, its
  ''' owning info card, the link-level source and the object-level source.
  ''' </summary>
  Public Class SpecificationInfoCardAttributes
    Inherits AttributeInheriter(Of ModelEF.RndvSpIcAu, ModelEF.RndvSpIc, ModelEF.RndvFrIp, ModelEF.RndvIp)
    Implements _Interfaces.Belmebex.Specifications.ISpecificationInfoCardAttributes

#Region "CONSTRUCTOR"
    Public Sub New(aSession As ISession(Of ModelEF.RnDConnection))
      MyBase.New(aSession)
    End Sub
#End Region

#Region "ISpecificationInfoCardAttributes impl"

    ''' <summary>
    ''' Builds DTOs for one info card's attributes, covering saved and unsaved rows, then fills
    ''' value lists for the whole result in one pass.
    ''' </summary>
    Friend Function GetAll(aParentId As Decimal, aParentVersion As Decimal, aInfoCardId As Decimal, aInfoCardNode As Decimal) As IEnumerable(Of _Interfaces.Model.AttributeDTO) Implements _Interfaces.Belmebex.Specifications.ISpecificationInfoCardAttributes.GetAll
      Dim l_Result As New List(Of _Interfaces.Model.AttributeDTO)
      Dim l_ModelEFList As New List(Of ModelEF.RndvSpIcAu)
      ' The query is deferred and runs only when AddRange enumerates it. Its results are ordered
      ' by AUSEQ.
      Dim l_SpIcAu = From i In Me.Session.Context.RndvSpIcAu Where i.SP = aParentId AndAlso i.SP_VERSION = aParentVersion AndAlso
                                                       i.IC = aInfoCardId AndAlso i.ICNODE = aInfoCardNode
                     Order By i.AUSEQ


      'Here we add the record even if it is just created and not yet stored
      l_ModelEFList.AddRange(l_SpIcAu)
      ' Added entities are not yet in the database, so the query above cannot return them. They
      ' are appended after the stored rows, which means an unsaved row appears last whatever its
      ' AUSEQ.
      l_ModelEFList.AddRange(Me.Session.Context.ChangeTracker.Entries(Of ModelEF.RndvSpIcAu)().
                                                           Where(Function(x) x.State = EntityState.Added AndAlso x.Entity.SP = aParentId AndAlso
                                                             x.Entity.SP_VERSION = aParentVersion AndAlso
                                                             x.Entity.IC = aInfoCardId AndAlso x.Entity.ICNODE = aInfoCardNode).Select(Function(x) x.Entity))

      For Each l_ModelEF As ModelEF.RndvSpIcAu In l_ModelEFList
        ' Rows whose RndvAu navigation is Nothing are dropped, because the Format and mapping
        ' below depend on it.
        If l_ModelEF.RndvAu IsNot Nothing Then
          Dim l_AttributeDTO As _Interfaces.Model.AttributeDTO = CustomMapper.RndvSpIcAu_DtoCompiled.Invoke(l_ModelEF) 'Map the ModelEF object to a _Interfaces.Model.AttributeDTO
          ' Without the GMP licence, CommentRequired is forced to Undefined, whatever the mapper
          ' produced.
          l_AttributeDTO.CommentRequired = If(Me.Session.Licenses.RnDSuiteGMP, l_AttributeDTO.CommentRequired, NullableBool.Undefined)
          l_AttributeDTO.Format = l_ModelEF.RndvAu.FORMAT
          ' The result is reassigned because the formatter returns a DTO rather than changing the
          ' one it is given.
          l_AttributeDTO = FormatAttributeValueIfPossible(l_AttributeDTO)
          l_Result.Add(l_AttributeDTO)
        End If
      Next
      ' This runs once, after all DTOs are built, so the value lists are resolved over the
      ' complete set rather than per item.
      Me.FillValueList(l_Result.AsQueryable)
      Return l_Result
    End Function

    ''' <summary>
    ''' Looks up the owning info card by parent id, version, secondary parent id and node, then lets
    ''' the base class add the attribute. The same DTO instance that was passed in is returned.
    ''' </summary>
    Public Function AssignAttribute(aAttributeDTO As _Interfaces.Model.AttributeDTO) As _Interfaces.Model.AttributeDTO Implements _Interfaces.Belmebex.Specifications.ISpecificationInfoCardAttributes.AssignAttribute
      Dim l_ModelEF As ModelEF.RndvSpIc = Me.Session.Context.RndvSpIc.FindFast(Me.Session.Context,
                                                                                aAttributeDTO.ParentId, aAttributeDTO.ParentVersion,
                                                                                aAttributeDTO.SecondaryParentId, aAttributeDTO.ParentNode)
      ' A missing info card becomes a translated BusinessException, with the DTO's
      ' ShortDescription filled into the message.
      If l_ModelEF Is Nothing Then
        Throw New Exceptions.BusinessException(String.Format(Me.GetTranslatedException("SpecificationInfocardNotFound"), aAttributeDTO.ShortDescription))
      End If

      Me.AddAttribute(aAttributeDTO, l_ModelEF)

      Return aAttributeDTO
    End Function

    ''' <summary>
    ''' The info card lookup serves only as an existence check. RemoveAttribute works from the DTO
    ''' alone.
    ''' </summary>
    Public Sub DeleteAttribute(aAttributeDTO As _Interfaces.Model.AttributeDTO) Implements _Interfaces.Belmebex.Specifications.ISpecificationInfoCardAttributes.DeleteAttribute
      Dim l_ModelEF As ModelEF.RndvSpIc = Me.Session.Context.RndvSpIc.FindFast(Me.Session.Context,
                                                                                aAttributeDTO.ParentId, aAttributeDTO.ParentVersion,
                                                                                aAttributeDTO.SecondaryParentId, aAttributeDTO.ParentNode)
      If l_ModelEF Is Nothing Then
        Throw New Exceptions.BusinessException(String.Format(Me.GetTranslatedException("SpecificationInfocardNotFound"), aAttributeDTO.ShortDescription))
      End If

      Me.RemoveAttribute(aAttributeDTO)
    End Sub

    ''' <summary>
    ''' Finds the single attribute row by the four info card keys plus the attribute ID and
    ''' Sequence, and changes only its VALUE. Every other field on the DTO is ignored.
    ''' </summary>
    Public Sub UpdateAttribute(aAttributeDTO As _Interfaces.Model.AttributeDTO) Implements _Interfaces.Belmebex.Specifications.ISpecificationInfoCardAttributes.UpdateAttribute
      Dim l_ModelEF As ModelEF.RndvSpIcAu = Me.Session.Context.RndvSpIcAu.FindFast(Me.Session.Context,
                                                                                    aAttributeDTO.ParentId, aAttributeDTO.ParentVersion,
                                                                                    aAttributeDTO.SecondaryParentId, aAttributeDTO.ParentNode,
                                                                                    aAttributeDTO.ID, aAttributeDTO.Sequence)
      If l_ModelEF Is Nothing Then
        Throw New Exceptions.BusinessException(String.Format(Me.GetTranslatedException("AttributeNotFound"), aAttributeDTO.ShortDescription))
      End If

      'Setting value for link object
      l_ModelEF.VALUE = aAttributeDTO.Value

    End Sub

#End Region

#Region "AttributeInheriter impl"

    ''' <summary>
    ''' Returns every attribute defined on the link object, read through its navigable wrapper, each
    ''' tagged with 0. Version normalisation runs on the list before it is returned.
    ''' </summary>
    Protected Overrides Function GetLinkLevelAttributes(aConfigurationalLinkObject As RndvFrIp) As List(Of AttributeInheriter(Of ModelEF.RndvSpIcAu, ModelEF.RndvSpIc, ModelEF.RndvFrIp, ModelEF.RndvIp).AttributeToBeAssigned)
      Dim l_NavigableRndvFrIp As NavigableRndvFrIp = New NavigableRndvFrIp(Me.Session, aConfigurationalLinkObject, False)
      Dim l_AttributesAdLink As IEnumerable(Of ModelEF.RndvFrIpAu) = l_NavigableRndvFrIp.RndvFrIpAu
      'Merge
      Dim l_Result As List(Of AttributeToBeAssigned) = l_AttributesAdLink.Select(Function(x) New AttributeToBeAssigned(x, 0)).ToList

      Me.NormalizeAttributeVersions(l_Result)

      Return l_Result
    End Function

    ''' <summary>
    ''' Returns every attribute of the configurational object, taken directly from its RndvIpAu
    ''' collection and tagged with 1, unlike the link-level entries.
    ''' </summary>
    Protected Overrides Function GetObjectLevelAttributes(aConfigurationalObject As RndvIp) As List(Of AttributeInheriter(Of ModelEF.RndvSpIcAu, ModelEF.RndvSpIc, ModelEF.RndvFrIp, ModelEF.RndvIp).AttributeToBeAssigned)
      Dim l_IpAttributes As ICollection(Of RndvIpAu) = aConfigurationalObject.RndvIpAu

      'Merge
      Dim l_Result As List(Of AttributeToBeAssigned) = l_IpAttributes.Select(Function(x) New AttributeToBeAssigned(x, 1)).ToList

      Me.NormalizeAttributeVersions(l_Result)

      Return l_Result
    End Function

    ''' <summary>
    ''' Same as GetLinkLevelAttributes, but keeps only attributes whose RndvAu has INHERIT_AU set to
    ''' Yes.
    ''' </summary>
    Protected Overrides Function GetMandatoryLinkLevelAttributes(aConfigurationalLinkObject As ModelEF.RndvFrIp) As List(Of AttributeInheriter(Of ModelEF.RndvSpIcAu, ModelEF.RndvSpIc, ModelEF.RndvFrIp, ModelEF.RndvIp).AttributeToBeAssigned)
      'All mandatory
      Dim l_NavigableRndvFrIp As NavigableRndvFrIp = New NavigableRndvFrIp(Me.Session, aConfigurationalLinkObject, False)
      Dim l_AttributesAdLink As IEnumerable(Of RndvFrIpAu) = l_NavigableRndvFrIp.RndvFrIpAu
      ' This filter is deferred. A new NavigableRndvFrIpAu is created for each item only when the
      ' Select below is enumerated by ToList.
      l_AttributesAdLink = From i In l_AttributesAdLink Where (New NavigableRndvFrIpAu(Me.Session, i, False)).RndvAu.INHERIT_AU = ThreeState.Yes

      'Merge (for now no precedence - non guaranteed order
      Dim l_Result As List(Of AttributeToBeAssigned) = l_AttributesAdLink.Select(Function(x) New AttributeToBeAssigned(x, 0)).ToList

      Me.NormalizeAttributeVersions(l_Result)

      Return l_Result
    End Function

    ''' <summary>
    ''' Object-level counterpart of the mandatory filter: only RndvIpAu entries whose RndvAu has
    ''' INHERIT_AU = Yes are kept, each tagged with 1.
    ''' </summary>
    Protected Overrides Function GetMandatoryObjectLevelAttributes(aConfigurationalObject As RndvIp) As List(Of AttributeInheriter(Of ModelEF.RndvSpIcAu, ModelEF.RndvSpIc, ModelEF.RndvFrIp, ModelEF.RndvIp).AttributeToBeAssigned)
      'All Mandatory
      Dim l_IpAttributes As IEnumerable(Of RndvIpAu) = From i In aConfigurationalObject.RndvIpAu Where (New NavigableRndvIpAu(Me.Session, i, False)).RndvAu.INHERIT_AU = ThreeState.Yes

      'Merge
      Dim l_Result As List(Of AttributeToBeAssigned) = l_IpAttributes.Select(Function(x) New AttributeToBeAssigned(x, 1)).ToList

      Me.NormalizeAttributeVersions(l_Result)

      Return l_Result
    End Function

    ''' <summary>
    ''' Creates a new attribute row under the given info card, registers it in the context and
    ''' returns a DTO mapped from it.
    ''' </summary>
    Protected Overrides Function AddAttributeToDbSet(aAttributeToBeAssigned As AttributeInheriter(Of ModelEF.RndvSpIcAu, ModelEF.RndvSpIc, ModelEF.RndvFrIp, ModelEF.RndvIp).AttributeToBeAssigned, aOperationalObject As SpecificationInfoCardRecord) As _Interfaces.Model.AttributeDTO
      Dim l_ModelEF As New ModelEF.RndvSpIcAu()

      'Associate via ID and Version
      l_ModelEF.SP = aOperationalObject.SP
      l_ModelEF.SP_VERSION = aOperationalObject.SP_VERSION
      l_ModelEF.IC = aOperationalObject.IC
      l_ModelEF.ICNODE = aOperationalObject.ICNODE

      ' Marks the row's audit WHAT as an attribute application.
      l_ModelEF.WHAT = EnumExtensions.GetDescription(What.ApplyAttribute)

      'Addlanguage needs to ba called
      l_ModelEF.AddLanguageInstanceDelegate = AddressOf Me.LanguageCreator.UpdateLanguageInstance

      'Associate attribute nav property
      Dim l_Au = Me.Session.Context.RndvAu.FindFast(Me.Session.Context, aAttributeToBeAssigned.Id, aAttributeToBeAssigned.Version)
      ' The attribute definition must exist for the given Id and Version, because
      ' l_Au.VALUE_LIST_TP is read two lines below.
      l_ModelEF.RndvAu = l_Au

      ' MapTo has to run before the translation call, since that call reads AU, AU_VERSION and
      ' VALUE from the row.
      aAttributeToBeAssigned.MapTo(l_ModelEF)
      TrySetValueListTranslations(l_ModelEF.AU, l_ModelEF.AU_VERSION, l_ModelEF.VALUE, l_Au.VALUE_LIST_TP, l_ModelEF)

      ' After AddFast, the row is in the Added state, so GetAll and GetSequenceNumber will see it
      ' before any save.
      Me.Session.Context.RndvSpIcAu.AddFast(Me.Session.Context, l_ModelEF)

      'Set parents for recursive call when occurring while inheriting
      l_ModelEF.OverridableParentView = DirectCast(aAttributeToBeAssigned.ConfigurationalParent, IHasLanguageEntity)

      ' The DTO is mapped after the row is added and its parent view is set, so it reflects the
      ' final state of the row.
      Dim l_Dto As New _Interfaces.Model.AttributeDTO
      CustomMapper.Map(l_ModelEF, l_Dto)

      Return l_Dto

    End Function

    ''' <summary>
    ''' Each audit hook ignores the entity and returns only the matching inheritance WHAT
    ''' description. This one handles a change.
    ''' </summary>
    Protected Overrides Function GetUpdatedState(aEntityObject As Object) As AttributeAuditDetails
      Dim l_AuditDetails As New AttributeAuditDetails
      l_AuditDetails.What = EnumExtensions.GetDescription(What.InheritanceChangeAttribute)
      Return l_AuditDetails
    End Function

#End Region

    ''' <summary>
    ''' Audit description for an attribute added through inheritance.
    ''' </summary>
    Protected Overrides Function GetAddedState(aEntityObject As Object) As AttributeAuditDetails
      Dim l_AuditDetails As New AttributeAuditDetails
      l_AuditDetails.What = EnumExtensions.GetDescription(What.InheritanceAddAttribute)
      Return l_AuditDetails
    End Function

    ''' <summary>
    ''' Audit description for an attribute removed through inheritance.
    ''' </summary>
    Protected Overrides Function GetDeletedState(aEntityObject As Object) As AttributeAuditDetails
      Dim l_AuditDetails As New AttributeAuditDetails
      l_AuditDetails.What = EnumExtensions.GetDescription(What.InheritanceDeleteAttribute)
      Return l_AuditDetails
    End Function

    ''' <summary>
    ''' Finds the next AUSEQ for an info card by combining rows in the context's Local view with
    ''' rows in the database. A row that is both loaded and stored appears twice, but that does not
    ''' change the maximum.
    ''' </summary>
    Protected Overrides Function GetSequenceNumber(aParentInstance As SpecificationInfoCardRecord) As Decimal
      Dim l_UncommittedAttribute = From x In Me.Session.Context.RndvSpIcAu.Local Where x.SP = aParentInstance.SP AndAlso x.SP_VERSION = aParentInstance.SP_VERSION AndAlso
                               x.IC = aParentInstance.IC AndAlso x.ICNODE = aParentInstance.ICNODE
      Dim l_AllAttributes As New List(Of ModelEF.RndvSpIcAu)
      l_AllAttributes.AddRange(l_UncommittedAttribute)
      l_AllAttributes.AddRange(From x In Me.Session.Context.RndvSpIcAu
                               Where x.SP = aParentInstance.SP AndAlso x.SP_VERSION = aParentInstance.SP_VERSION AndAlso
                               x.IC = aParentInstance.IC AndAlso x.ICNODE = aParentInstance.ICNODE)
      If Not l_AllAttributes.Any Then
        Return 1
      Else
        ' For example, with stored sequences 1, 2, 3 and an unsaved row at 4, the result is 5.
        ' With no rows at all, the branch above returns 1.
        Return l_AllAttributes.Select(Function(aX) aX.AUSEQ).Max() + 1
      End If
    End Function

    ''' <summary>
    ''' Collects the attributes that would be inherited and maps each one onto a fresh RndvSpIcAu.
    ''' These new rows are not added to the context and get no info card keys here.
    ''' </summary>
    Public Function GetInheritedAttributes(aOperationalObject As ModelEF.RndvSpIc, aConfigurationalLinkObject As ModelEF.RndvFrIp, aConfigurationalObject As ModelEF.RndvIp) As List(Of ModelEF.RndvSpIcAu)
      Dim l_GatheredAttributes As List(Of AttributeInheriter(Of ModelEF.RndvSpIcAu, ModelEF.RndvSpIc, ModelEF.RndvFrIp, ModelEF.RndvIp).AttributeToBeAssigned) = Me.GatherAttributesForInheritance(aOperationalObject, aConfigurationalLinkObject, aConfigurationalObject)
      Return (From x In l_GatheredAttributes Select DirectCast(x.MapTo(New RndvSpIcAu), RndvSpIcAu)).ToList
    End Function

  End Class


End Namespace
