' Creates a new version of an existing specification and re-evaluates the calculated info fields
' of a specification version. CreateNewVersion runs its checks in a fixed order: id, permission,
' existence, frame, then material. It then numbers the new version one above the highest existing
' version and picks translations according to where the material comes from. Next it creates the
' full specification, registers a context built from the source's five context keys, and merges
' the source's data into the new target. EvaluateInfoFieldCalculations pairs two info-card lists
' by index, collects every error, and throws them together once the loop ends.
Imports System.Data.Entity.SqlServer
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF.Base
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.EF.Model.DTO
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.Common.Exceptions
Imports RnD.BusinessLayer.EF.Utils.ExtensionMethods
Imports RnD.BusinessLayer.EF.Model
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.Common.Interfaces.Logging
Imports RnD.Common.Menus
Imports RnD.Common.Menus.Utils
Imports RnD.BusinessLayer.EF.Utils
Imports KellermanSoftware.CompareNetObjects
Imports System.Data.Entity
Imports System.Data.Entity.Infrastructure
Imports PostSharp
Imports LorriVio
Imports RnD.Common
Imports RnD.Belmebex.EF.Belmebex
Imports RnD.Belmebex.EF.ModelAssemblers
Imports RnD.Belmebex.EF.Specification.Utils
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Specification
Partial Public Class Specification
    Inherits BusinessObject
    Implements ISpecification

    <SetContext>
    Public Function CreateNewVersion(aSpecificationId As Decimal, aSpecificationVersion As Decimal) As SpecificationFullDTO Implements ISpecification.CreateNewVersion

        ' A zero id is rejected before any database query runs.
        If aSpecificationId = 0 Then
            Throw New BusinessException(GetTranslatedException("SpecificationID"))
        End If

        If Not IsCreateNewVersionAllowed(aSpecificationId) Then
            Throw New BusinessException(GetTranslatedException("CreateNewVersionNotAllowed"))
        End If

        ' Max over a nullable projection gives Nothing when no rows match, which is the not-found
        ' case below. For existing versions 1, 2 and 3, lLastVersion is 3.
        Dim lLastVersion = Session.Context.RndvSp.Where(Function(sp) sp.SP = aSpecificationId).Select(Function(spec) If(spec IsNot Nothing, spec.SP_VERSION, CType(Nothing, Decimal?))).Max()
        If Not lLastVersion.HasValue Then
            Throw New BusinessException(GetTranslatedException("SpecificationNotFound"))
        End If

        ' This loads the version being copied, which is not necessarily the latest; its frame
        ' becomes the template.
        Dim lSpecification = Session.Context.RndvSp.FindFast(Session.Context, aSpecificationId, aSpecificationVersion)
        Dim lTemplate = lSpecification.RndvFr

        If lTemplate Is Nothing Then
            Throw New BusinessException(GetTranslatedException("NullFrame"))
        End If

        ' The validated frame, not the raw template, supplies the FR, version and context used for
        ' the initializer and for creation.
        Dim lFrame = GetValidatedFrame(lTemplate.FR_VALUE, lTemplate.CONTEXT)

        ' The material is the first whose MA_VALUE equals the specification's SP_VALUE.
        Dim lMaterial = Session.Context.RndvMaterial.FirstOrDefault(Function(ma) ma.MA_VALUE = lSpecification.SP_VALUE)

        If lMaterial Is Nothing Then
            Throw New BusinessException(GetTranslatedException("NullMaterial"))
        End If

        Dim lCopySpecification = SpecificationAssembler.Map(lSpecification)

        ' Map is applied twice. The second result is what MergeSourceIntoTargetSpecification later
        ' receives as the source data.
        Dim lTargetSpecification = SpecificationAssembler.Map(lCopySpecification)

        Dim lTargetSpCreateInfo = New CreateSpecificationDTO()

        Dim lInit As New InitializerStub()
        lInit.SpecificationId = aSpecificationId
        ' The new number always follows the highest existing version. Copying version 1 when
        ' version 3 exists still produces version 4.
        lInit.SpecificationVersion = lLastVersion.Value + 1
        lInit.Template = lFrame.FR
        lInit.TemplateVersion = lFrame.FR_VERSION
        lInit.Context = lFrame.CONTEXT
        lTargetSpCreateInfo.SpecificationType = lSpecification.STYPE
        lTargetSpCreateInfo.LifeCycle = lSpecification.LC
        lTargetSpCreateInfo.IsCopyOrNewVersion = True

        lTargetSpCreateInfo.Translations = New List(Of TranslationDTO)
        ' For materials not sourced from "ELRIVEL", the description and translations come from the
        ' material. For "ELRIVEL" materials, the source specification version's own translations are
        ' copied.
        If lMaterial.MA_SOURCE <> "ELRIVEL" Then
            ' Only LANG_ID and DESCRIPTION are carried from each material translation into a new
            ' RndvSpLang before UpdateTranslations processes the list.
            Dim lMaterialTranslations = Session.Context.RndvMaterialLang.Where(Function(s) s.MA.Equals(lMaterial.MA)).ToList
            Dim lTranslations As New List(Of RndvSpLang)
            For Each lTranslation In lMaterialTranslations
                Dim lLang As New RndvSpLang()
                lLang.LANG_ID = lTranslation.LANG_ID
                lLang.DESCRIPTION = lTranslation.DESCRIPTION
                lTranslations.Add(lLang)
            Next
            lTargetSpCreateInfo.MaterialDescription = lMaterial.DESCRIPTION
            lTargetSpCreateInfo.Translations = UpdateTranslations(lTranslations)

        Else

            ' This filters on both id and the requested version, so the translations come from the
            ' copied version rather than the latest one.
            Dim lSpecTranslations = Session.Context.RndvSpLang.Where(Function(x) x.SP = aSpecificationId AndAlso x.SP_VERSION = aSpecificationVersion).ToList
            lTargetSpCreateInfo.Translations = UpdateTranslations(lSpecTranslations)
        End If

        Dim lTargetSpecificationDetails = CreateFullSpecification(lInit, lFrame, lMaterial, lTargetSpCreateInfo, Nothing)

        '** Initialize the specification context!!!

        Dim lKeys = New List(Of ContextKeyDTO) From {
            SetEmptyContextKey(1, lSpecification.RndvSpContext.SP_KEY1),
            SetEmptyContextKey(2, lSpecification.RndvSpContext.SP_KEY2),
            SetEmptyContextKey(3, lSpecification.RndvSpContext.SP_KEY3),
            SetEmptyContextKey(4, lSpecification.RndvSpContext.SP_KEY4),
            SetEmptyContextKey(5, lSpecification.RndvSpContext.SP_KEY5)}

        ' The context can only be initialized after creation, because it needs the new
        ' specification's ID and Version. The keys are the source's five context keys, each passed
        ' through SetEmptyContextKey with its position 1 to 5.
        Dim lSpecContext = SpecificationContexts.InitializeContext(lTargetSpecificationDetails.ID.Value, lTargetSpecificationDetails.Version.Value, lTargetSpecificationDetails.Context, lMaterial.MA, lKeys)

        SpecificationContexts.AddContext(lSpecContext)

        ' ** Remap infocards or translations here (using the source specification + targetspecification data

        '** We want to populate the targetspecification with the infocards from the source specification
        lTargetSpecificationDetails = MergeSourceIntoTargetSpecification(New SpecificationDetailsProvider(Session, lTargetSpecificationDetails), lTargetSpecification)

        ' The returned details are the result of the merge, not the freshly created specification.
        Return (lTargetSpecificationDetails)

    End Function

    Public Sub EvaluateInfoFieldCalculations(aSpecId As Decimal, aSpecVersion As Decimal, Optional aIgnoreInvalidatedValues As Boolean = False) Implements ISpecification.EvaluateInfoFieldCalculations
        ' need to get all info cards pre-calculation, then re-pull them and evaluate all the calculated fields

        Dim lSpContext As SpecificationFullDTO = GetFull(aSpecId, aSpecVersion, False)
        ' This snapshot is taken before any evaluation and is passed as the pre-calculation
        ' counterpart of each card.
        Dim lInfoCardsPreCalculation = SpecificationInfoCards.GetAll(aSpecId, aSpecVersion, True)
        ' The same call is made again to get a separate list. This second list is attached to
        ' lSpContext and is the one that gets evaluated.
        Dim lInfoCardAfterEnsure = SpecificationInfoCards.GetAll(aSpecId, aSpecVersion, True)
        lSpContext.InfoCards = lInfoCardAfterEnsure
        Dim lErrors As New List(Of Exception)
        Dim i As Integer
        ' Cards are paired by position. ElementAtOrDefault yields Nothing for the pre-calculation
        ' card if the first list is shorter.
        For i = 0 To lInfoCardAfterEnsure.Count - 1
            SpecificationInfoCards.EvaluateCalculationsAndUpdateInfoFields(aSpecId, lSpContext, lErrors, lInfoCardAfterEnsure.ElementAtOrDefault(i), lInfoCardsPreCalculation.ElementAtOrDefault(i),
                                                                           lInfoCardAfterEnsure.ElementAtOrDefault(i).InfoFields.Count, aIgnoreInvalidatedValues)
        Next
        ' Errors from every card are gathered first, so one failing card does not stop evaluation
        ' of the rest. They are then raised together as one AggregateException.
        If lErrors.Any Then
            Throw New AggregateException(lErrors)
        End If
    End Sub

End Class
End Namespace
