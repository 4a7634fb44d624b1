' Reads the info fields of a specification's info card and gathers bill-of-material data from its
' component-list fields. Both GetLazy overloads find the info card record by specification id,
' version and node number. They then set SpecificationInfoCard's shared ParentType and
' ParentObject before handing the record to GetInfoFields or GetInfoField, so that order must be
' kept. GetBomInfoFields queries the database first. If the query finds nothing, it falls back to
' card entities tracked by the context.
Imports System.Data.Entity
Imports RnD.Model.EF
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.Common
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Base
Imports RnD.Belmebex.EF.ModelAssemblers

Namespace Specification

    Partial Public Class SpecificationInfoField
        Inherits InfoFieldBase(Of SpecificationInfoCardRecord, SpecificationInfoItemRecord, SpecificationInfoItemLayoutRecord)
        Implements ISpecificationInfoField, RnD.BusinessLayer.Interfaces.Common.IComparable

#Region "Methods"
        Public Function GetLazy(aSpecId As Decimal, aVersion As Decimal, aInfoCardNodeNumber As Decimal, Optional aFetchValueList As Boolean = True) As IQueryable(Of InfoFieldFullDTO) Implements ISpecificationInfoField.GetLazy
            Dim specContext As SpecificationInfoCardRecord = Session.Context.RndvSpIc.FirstOrDefault(Function(lSpIc) lSpIc.SP = aSpecId AndAlso lSpIc.SP_VERSION = aVersion AndAlso lSpIc.ICNODE = aInfoCardNodeNumber)
            ' When no card matches the id, version and node, the caller gets an empty queryable
            ' instead of Nothing.
            If specContext Is Nothing Then Return New List(Of InfoFieldFullDTO)().AsQueryable()
            SpecificationInfoCard.ParentType = HasInfoCardsAndAttributesImplementations.Specification
            ' The parent object is built from the found record's SP and SP_VERSION, which equal
            ' the arguments because of the lookup filter.
            SpecificationInfoCard.ParentObject = SpecificationInfoCard.GetSpecificationInfoCardParentObject(specContext.SP, specContext.SP_VERSION)

            Return GetInfoFields(specContext, aFetchValueList).AsQueryable
        End Function

        Public Function GetLazy(aSpecId As Decimal, aVersion As Decimal, aInfoCardNodeNumber As Decimal, aInfoFieldId As Decimal) As InfoFieldFullDTO Implements ISpecificationInfoField.GetLazy
            ' This overload has no empty-result path, so a matching card must exist: with no
            ' match, specContext is Nothing and reading its SP below throws.
            Dim specContext As SpecificationInfoCardRecord = Session.Context.RndvSpIc.FirstOrDefault(Function(lSpIc) lSpIc.SP = aSpecId AndAlso lSpIc.SP_VERSION = aVersion AndAlso lSpIc.ICNODE = aInfoCardNodeNumber)
            SpecificationInfoCard.ParentType = HasInfoCardsAndAttributesImplementations.Specification
            SpecificationInfoCard.ParentObject = SpecificationInfoCard.GetSpecificationInfoCardParentObject(specContext.SP, specContext.SP_VERSION)

            Return GetInfoField(specContext, aInfoFieldId)
        End Function
        Public Function GetBomInfoFields(ByVal aSpecId As Decimal, ByVal aVersion As Decimal) As IQueryable(Of RnD.BusinessLayer.Interfaces.Model.BillOfMaterialFullDTO) Implements ISpecificationInfoField.GetBomInfoFields
            Dim bomList = New List(Of BillOfMaterialFullDTO)

            ' Pairs each card with its items, keeps only ComponentList items and orders them by
            ' card node, so node 1 fields come before node 2. ToList runs the query here.
            Dim infoFieldsCheck = Session.Context.RndvSpIc.Where(Function(lSpIc) lSpIc.SP = aSpecId AndAlso lSpIc.SP_VERSION = aVersion).SelectMany(Function(lSpIc) lSpIc.RndvSpIis, Function(lSpIc, lSpIi) New With {.lSpIc = lSpIc, .lSpIi = lSpIi}).Where(Function(lSpIi_) lSpIi_.lSpIi.DSP_TP = DisplayType.ComponentList).OrderBy(Function(lSpIc) lSpIc.lSpIc.ICNODE).Select(Function(lSpIi) New With {Key .InfoField = lSpIi.lSpIi, Key .InfoCard = lSpIi.lSpIc}).ToList()

            If infoFieldsCheck Is Nothing OrElse Not infoFieldsCheck.Any Then
                ' The fallback reads entities through ChangeTracker, so it also returns cards
                ' added to the context but not yet saved. It checks the IC and ICNODE match
                ' explicitly on the in-memory pairs.
                infoFieldsCheck = Session.Context.ChangeTracker.Entries(Of SpecificationInfoCardRecord).Where(Function(lSpIc) lSpIc.Entity.SP = aSpecId AndAlso lSpIc.Entity.SP_VERSION = aVersion).[Select](Function(x) x.Entity).SelectMany(Function(lSpIc) lSpIc.RndvSpIis, Function(lSpIc, lSpIi) New With {.lSpIc = lSpIc, .lSpIi = lSpIi}).Where(Function(lSpIi_) lSpIi_.lSpIi.DSP_TP = DisplayType.ComponentList AndAlso lSpIi_.lSpIc.IC = lSpIi_.lSpIi.IC AndAlso lSpIi_.lSpIc.ICNODE = lSpIi_.lSpIi.ICNODE).OrderBy(Function(lSpIc) lSpIc.lSpIc.ICNODE).Select(Function(lSpIi) New With {Key .InfoField = lSpIi.lSpIi, Key .InfoCard = lSpIi.lSpIc}).ToList()
            End If

            ' ToList never yields Nothing, so only the Any test decides whether mapping runs.
            If infoFieldsCheck IsNot Nothing AndAlso infoFieldsCheck.Any Then
                For Each infoFieldsContains In infoFieldsCheck
                    Dim dto = SpecificationInfoFieldAssambler.Map(infoFieldsContains.InfoField)
                    ' SetBomInformation fills dto.BillOfMaterial from the card and field, and the
                    ' next line collects it.
                    SetBomInformation(dto, infoFieldsContains.InfoCard, infoFieldsContains.InfoField, True)
                    bomList.Add(dto.BillOfMaterial)
                Next
            End If
            ' When neither source has component-list fields, the result is an empty queryable.
            Return bomList.AsQueryable()
        End Function


#End Region

    End Class
End Namespace
