' Manages the attributes attached to a material record through an Entity Framework context:
' assigning, updating, removing and listing them, and syncing them when an edited material DTO is
' saved. The class specializes a generic attribute-inheritance base class. It supplies how
' attributes are taken from a configuration object (RndvFr), how a new material attribute row is
' built and registered, which audit text each kind of change records, and the next sequence
' number. The public methods first look up the material or attribute and throw a BusinessException
' with a translated message when it is missing. The header listing merges stored rows with rows
' added to the context but not yet saved.
Imports System.Data.Entity
Imports PostSharp.Patterns.Contracts
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Belmebex.Material
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Belmebex.EF.ModelAssemblers
Imports RnD.Model.EF

Namespace Material
Public Class MaterialAttributes
    Inherits AttributeInheriter(Of RndvMaterialAu, RndvMaterial, RndvFr, RndvFr)
    Implements IMaterialAttributes

    ''' <summary>
    ''' Created on first use by the AttributeAssembler property and reused afterwards.
    ''' </summary>
    Private _mAttributeAssembler As MaterialAttributeAssembler = Nothing

    Friend Sub New(ByVal aSession As BusinessLayer.EF.Interfaces.ISession(Of RnD.Model.EF.RnDConnection))
        MyBase.New(aSession)
        Return
    End Sub

    ''' <summary>
    ''' The material is looked up by the DTO's ParentId, so ParentId must hold the material id. The
    ''' same DTO instance that was passed in is returned.
    ''' </summary>
    Public Function AssignAttribute(ByVal aAttributeDTO As AttributeDTO) As AttributeDTO Implements IMaterialAttributes.AssignAttribute
        Dim lMaterial = Session.Context.RndvMaterial.FindFast(Session.Context, aAttributeDTO.ParentId)
        If lMaterial Is Nothing Then
            Throw New BusinessException(GetTranslatedException("MaterialNotFound"))
        End If
        MyBase.AddAttribute(aAttributeDTO, lMaterial)
        Return aAttributeDTO
    End Function

    Public Sub DeleteAttribute(ByVal aAttributeDTO As AttributeDTO) Implements IMaterialAttributes.DeleteAttribute
        MyBase.RemoveAttribute(aAttributeDTO)

        Return
    End Sub

    Public Sub UpdateAttribute(ByVal aAttributeDTO As AttributeDTO) Implements IMaterialAttributes.UpdateAttribute
        ' The row is identified by material id, attribute id and sequence, so one attribute
        ' assigned more than once is told apart by its sequence.
        Dim lMaterialAttribute = Session.Context.RndvMaterialAu.FindFast(Session.Context, aAttributeDTO.ParentId, aAttributeDTO.ID, aAttributeDTO.Sequence)
        If lMaterialAttribute Is Nothing Then
            Throw New BusinessException(String.Format(GetTranslatedException("AttributeNotFound"), aAttributeDTO.ShortDescription))
        End If

        ' Only the value is changed here; the entity is tracked by the context, so the change is
        ' picked up when the context is saved.
        lMaterialAttribute.VALUE = aAttributeDTO.Value
        Return
    End Sub

    Public Function GetHeaders(
                                        ByVal aMaterialId As Decimal?) _
                                        As IQueryable(Of AttributeDTO) _
                                        Implements IMaterialAttributes.GetHeaders

        Dim lHeaders As New List(Of AttributeDTO)
        ' This database query sees only persisted rows, ordered by sequence.
        Dim lOldAttributes = (From materialAu In Session.Context.RndvMaterialAu
                        Where
                            materialAu.MA = aMaterialId
                        Order By materialAu.AUSEQ).ToList

        ' Rows in the Added state are not in the database yet, so they are pulled from the change
        ' tracker. This lets attributes assigned earlier in the same unit of work appear too. They
        ' are appended after the sorted stored rows, unsorted.
        Dim lAddedItems = (Session.Context.ChangeTracker.Entries() _
                            .Where(Function(x) x.State = EntityState.Added) _
                            .Select(Function(x) x.Entity)) _
                            .OfType(Of RndvMaterialAu)() _
                            .Where(Function(x) x.MA = aMaterialId)
        lOldAttributes.AddRange(lAddedItems)


        For Each lOldAttribute In lOldAttributes
            'check for orphans
            If lOldAttribute.RndvAu IsNot Nothing Then
                Dim lHeaderDTO = MaterialAttributeAssembler.RndvMaterialAu_DtoCompiled(lOldAttribute)
                ' Without the GMP license, CommentRequired is forced to No whatever the stored
                ' setting is.
                lHeaderDTO.CommentRequired = If(Session.Licenses.RnDSuiteGMP,
                                                    lHeaderDTO.CommentRequired,
                                                    NullableBool.No)
                lHeaderDTO = MyBase.FormatAttributeValueIfPossible(lHeaderDTO)
                ' Each header gets a fresh, empty value list rather than a loaded one.
                lHeaderDTO.ValueList = New ValueList(Of ValueListBaseDTO)
                lHeaders.Add(lHeaderDTO)
            End If
        Next
        Return lHeaders.AsQueryable()
    End Function

    Public Sub UpdateAttributes(ByVal aNewMaterial As BusinessLayer.Interfaces.Belmebex.Model.MaterialDTO, ByVal aOldMaterial As BusinessLayer.Interfaces.Belmebex.Model.MaterialDTO) _
    Implements IMaterialAttributes.UpdateAttributes
        ' The base check decides whether the attribute collections differ. When both are Nothing,
        ' there is nothing to synchronize.
        If MyBase.CheckAndSetNestedProperty(Of AttributeDTO)(aNewMaterial.Attributes, aOldMaterial.Attributes) Then
            If aNewMaterial.Attributes Is Nothing AndAlso aOldMaterial.Attributes Is Nothing Then
                Return
            End If
            Dim lMaterial = Session.Context.RndvMaterial.FindFast(Session.Context, aNewMaterial.ID)
            Dim lNewAttributes As List(Of AttributeDTO) = aNewMaterial.Attributes.ToList
            Dim lOldAttributes As List(Of AttributeDTO) = aOldMaterial.Attributes.ToList
            ' The base Update compares the new and old lists and applies additions, changes and
            ' removals against the material entity.
            MyBase.Update(lNewAttributes, lOldAttributes, lMaterial)
        End If
        Return
    End Sub

#Region " Implement abstract members "

    ''' <summary>
    ''' Materials have no link-level attributes, so Nothing is returned here and in the mandatory
    ''' variant.
    ''' </summary>
    Protected Overrides Function GetLinkLevelAttributes(aConfigurationalLinkObject As RndvFr) As List(Of [AttributeToBeAssigned])
        Return Nothing
    End Function

    ''' <summary>
    ''' Every attribute of the configuration object is a candidate at configurational-object level.
    ''' The versions are normalized before the list is returned.
    ''' </summary>
    Protected Overrides Function GetObjectLevelAttributes(aConfigurationalObject As RndvFr) As List(Of [AttributeToBeAssigned])
        'Get all the configuration attributes that should be defaulted to material Attributes.
        Dim lConfigurationAUToBeAssigned As List(Of AttributeToBeAssigned) = (From lNavigable In aConfigurationalObject.RndvFrAu
                                   Select New AttributeToBeAssigned(lNavigable, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalObject)) _
                                   .ToList()
        NormalizeAttributeVersions(lConfigurationAUToBeAssigned)
        Return lConfigurationAUToBeAssigned
    End Function

    Protected Overrides Function GetMandatoryLinkLevelAttributes(aConfigurationalLinkObject As RndvFr) As List(Of [AttributeToBeAssigned])
        Return Nothing
    End Function

    ''' <summary>
    ''' Only attributes whose definition has INHERIT_AU set to Yes are mandatory. The definition is
    ''' read through a navigable wrapper around each configuration attribute row.
    ''' </summary>
    Protected Overrides Function GetMandatoryObjectLevelAttributes(aConfigurationalObject As RndvFr) As List(Of [AttributeToBeAssigned])
        Dim lAttributesToBeAssigned As List(Of AttributeToBeAssigned) = (From lNavigable In _
                                                                        aConfigurationalObject.RndvFrAu
                                   Where New NavigableRndvFrAu(Me.Session, lNavigable, False).RndvAu.INHERIT_AU =
                                       ThreeState.Yes
                                    Select New AttributeToBeAssigned(lNavigable, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalObject)) _
                                        .ToList()
        NormalizeAttributeVersions(lAttributesToBeAssigned)
        Return lAttributesToBeAssigned
    End Function

    Protected Overrides Function AddAttributeToDbSet(
                            aAttributeToBeAssigned As AttributeToBeAssigned,
                            aOperationalObject As RndvMaterial
                        ) As AttributeDTO
        Dim lNewMaterialAttributeAu As New RndvMaterialAu
        lNewMaterialAttributeAu.MA = aOperationalObject.MA
        ' The language delegate lets the new row create its translated language instances through
        ' the base class's language creator.
        lNewMaterialAttributeAu.AddLanguageInstanceDelegate = AddressOf MyBase.LanguageCreator.UpdateLanguageInstance

        ' The attribute definition is looked up by id and version. Its value list type is needed
        ' for the translation step below.
        Dim lRndvAu = Session.Context.RndvAu.FindFast(Session.Context, aAttributeToBeAssigned.Id, aAttributeToBeAssigned.Version)
        lNewMaterialAttributeAu.RndvAu = lRndvAu
        ' MapTo runs before TrySetValueListTranslations, which reads AU, AU_VERSION and VALUE from
        ' the new row.
        aAttributeToBeAssigned.MapTo(lNewMaterialAttributeAu)
        MyBase.TrySetValueListTranslations(lNewMaterialAttributeAu.AU, lNewMaterialAttributeAu.AU_VERSION, lNewMaterialAttributeAu.VALUE, lRndvAu.VALUE_LIST_TP, lNewMaterialAttributeAu)


        Session.Context.RndvMaterialAu.AddFast(Session.Context, lNewMaterialAttributeAu)
        ' The configuration parent is recorded after the row is registered with the context.
        lNewMaterialAttributeAu.OverridableParentView = aAttributeToBeAssigned.ConfigurationalParent
        Dim lAttributeDTO As New AttributeDTO
        ' The returned DTO is mapped from the newly created row.
        lAttributeDTO = AttributeAssembler.Map(lNewMaterialAttributeAu)

        Return lAttributeDTO
    End Function

    ''' <summary>
    ''' The audit details carry only the description of the material attribute update action; the
    ''' entity argument is not used. The same holds for the add and delete variants below.
    ''' </summary>
    Protected Overrides Function GetUpdatedState(aEntityObject As Object) As AttributeAuditDetails
        Return New AttributeAuditDetails With {.What = What.MatAttUpd.GetDescription()}
    End Function

    Protected Overrides Function GetAddedState(aEntityObject As Object) As AttributeAuditDetails
        Return New AttributeAuditDetails With {.What = What.MatAttAdd.GetDescription()}
    End Function

    Protected Overrides Function GetDeletedState(aEntityObject As Object) As AttributeAuditDetails
        Return New AttributeAuditDetails With {.What = What.MatAttDel.GetDescription()}
    End Function

    ''' <summary>
    ''' The next sequence combines rows in Local with stored rows. Local includes tracked rows not
    ''' yet saved, so repeated assignments in one unit of work get distinct numbers. Rows appearing
    ''' in both lists do not affect the maximum. Example: stored AUSEQ 1, 2 and 5 plus a pending 6
    ''' gives 7; with no rows the result is 1.
    ''' </summary>
    Protected Overrides Function GetSequenceNumber(
                                        aRndvMaterial As RndvMaterial
                                    ) As Decimal
        Dim lMaterialAttributesList = Session.Context.RndvMaterialAu.Local.
                                                Where(Function(aX) aX.MA = aRndvMaterial.MA).ToList
        lMaterialAttributesList.AddRange((From aX In Session.Context.RndvMaterialAu
                                Where aX.MA = aRndvMaterial.MA).ToList)
        If Not lMaterialAttributesList.Any Then
            Return 1
        End If
        Return lMaterialAttributesList.Select(Function(aX) aX.AUSEQ).Max + 1

    End Function

#End Region

    ''' <summary>
    ''' Lazily creates the assembler once per instance and returns the cached one afterwards.
    ''' </summary>
    Private ReadOnly Property AttributeAssembler As MaterialAttributeAssembler
        Get
            If _mAttributeAssembler Is Nothing Then
                _mAttributeAssembler = New MaterialAttributeAssembler
            End If
            Return _mAttributeAssembler
        End Get
    End Property

End Class
End Namespace
