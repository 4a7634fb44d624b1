' Copies a stored specification into a new one and manages its info cards and configured info
' profiles. Copy finds the source by id and version and picks which translations the new
' specification receives. It then calls Create and merges the old specification's details into the
' result. The info card methods validate the specification and hand off to SpecificationInfoCards.
' The private UpdateTranslations overloads turn language rows into TranslationDTO objects, each
' carrying one localized property.
Imports RnD.BusinessLayer.EF.Aspects
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Enterprise
Imports RnD.BusinessLayer.Interfaces.Belmebex
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Belmebex.EF.ModelAssemblers
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Specification
    Partial Public Class Specification
        Inherits BusinessLayer.EF.Base.BusinessObject
        Implements BusinessLayer.Interfaces.Belmebex.Specifications.ISpecification

        Public Function Copy(aOldSpecificationId As Decimal, aOldSpecificationVersion As Decimal, aCreationObject As RnD.BusinessLayer.Interfaces.Belmebex.Model.CreateSpecificationDTO) As RnD.BusinessLayer.Interfaces.Belmebex.Model.SpecificationFullDTO Implements Specifications.ISpecification.Copy
            ' A missing source id/version pair stops the copy before anything is created.
            Dim _oldSpecificationEntity = Session.Context.RndvSp.FindFast(Session.Context, aOldSpecificationId, aOldSpecificationVersion)
            If _oldSpecificationEntity Is Nothing Then
                Throw New BusinessException(GetTranslatedException("SourceSpecificationNotFound"))
            End If

            ' SingleOrDefault yields Nothing when no material has this value and throws when more
            ' than one does, so SP_VALUE is expected to match at most one material.
            Dim oldSpecificationMaterial = Session.Context.RndvMaterial.SingleOrDefault(Function(s) s.MA_VALUE.Equals(_oldSpecificationEntity.SP_VALUE))

            ' Material translations are reused only when a material shares the old SP_VALUE, its
            ' source is not "ELRIVEL", and the requested description equals the material's description
            ' unchanged.
            If oldSpecificationMaterial IsNot Nothing AndAlso oldSpecificationMaterial.MA_SOURCE <> "ELRIVEL" AndAlso aCreationObject.MaterialDescription = oldSpecificationMaterial.DESCRIPTION Then
                ' These are language rows of the matched material, not of the old specification.
                Dim oldMaterialTranslations = (From s In Session.Context.RndvMaterialLang
                        Where s.MA.Equals(oldSpecificationMaterial.MA)).ToList()

                ' Material language rows are copied into RndvSpLang objects so the RndvSpLang
                ' overload of UpdateTranslations can process them; only LANG_ID and DESCRIPTION
                ' are carried over.
                Dim newMaterialTranslations As New List(Of RndvSpLang)
                For Each tr In oldMaterialTranslations
                    Dim translation As New RnD.Model.EF.RndvSpLang
                    translation.LANG_ID = tr.LANG_ID
                    translation.DESCRIPTION = tr.DESCRIPTION
                    newMaterialTranslations.Add(translation)
                Next

                aCreationObject.Translations = UpdateTranslations(newMaterialTranslations)
            Else
                ' Leading and trailing spaces are ignored here, so "Steel " and "Steel" count as
                ' unchanged. When the description really changed, only translations that pass
                ' IsCurrentLanguage are kept.
                If LTrim(RTrim(_oldSpecificationEntity.DESCRIPTION)) <> LTrim(RTrim(aCreationObject.MaterialDescription)) Then
                    Dim tTranslations = (From x In Session.Context.RndvSpLang Where x.SP = aOldSpecificationId AndAlso x.SP_VERSION = aOldSpecificationVersion).ToList()
                    tTranslations = tTranslations.Where(AddressOf IsCurrentLanguage).ToList()
                    aCreationObject.Translations = UpdateTranslations(tTranslations)
                Else
                    ' With an unchanged description, every translation of the old version is
                    ' carried over without filtering.
                    Dim translations = (From x In Session.Context.RndvSpLang Where x.SP = aOldSpecificationId AndAlso x.SP_VERSION = aOldSpecificationVersion).ToList()
                    aCreationObject.Translations = UpdateTranslations(translations)
                End If
            End If

            ' Create must run after aCreationObject.Translations is set, because the new
            ' specification is built from that object.
            Dim newSpec = Create(aCreationObject)
            ' The entity is mapped to a DTO and then mapped again, giving the form passed as the
            ' source argument to the merge below.
            Dim entityToDTO = SpecificationAssembler.Map(_oldSpecificationEntity)
            Dim oldSpecification = SpecificationAssembler.Map(entityToDTO)

            ' Note: We need to Merge information here because the Copy function involves creation
            ' of a new Material/Specification.  Therefore, existing information must be copied over to it.
            newSpec = MergeSourceIntoTargetSpecificationOnCopy(New RnD.Belmebex.EF.Specification.Utils.SpecificationDetailsProvider(Session, newSpec), oldSpecification)

            ' The merged specification is returned, not the one Create produced.
            Return newSpec

        End Function

        Public Function AddInfoCards(aInfoProfiles As Generic.List(Of GenericDTOKeys), aSpecId As Decimal, Optional aSpecVersion As Decimal = 0) As AssignInfoCardResponseDTO Implements Specifications.ISpecification.AddInfoCards
            ' The stub passes the specification's id, version, SP_VALUE as short description and
            ' CONTEXT to SpecificationInfoCards.
            Dim infocardStub = New BusinessLayer.EF.Stubs.InitializerStub()
            ' With the optional version left out, version 0 is passed to FindFast.
            Dim specEntity = Session.Context.RndvSp.FindFast(Session.Context, aSpecId, aSpecVersion)
            If specEntity Is Nothing Then
                Throw New BusinessException(GetTranslatedException("SpecificationNotExists"))
            End If
            infocardStub.SpecificationId = aSpecId
            infocardStub.SpecificationVersion = aSpecVersion
            infocardStub.ShortDescription = specEntity.SP_VALUE
            infocardStub.Context = specEntity.CONTEXT
            Return SpecificationInfoCards.CreateInfoCards(aInfoProfiles, infocardStub)
        End Function

        Public Sub DeleteInfoCard(aInfoCard As InfoCardHeaderDTO) Implements Specifications.ISpecification.DeleteInfoCard
            SpecificationInfoCards.DeleteInfoCard(aInfoCard)
        End Sub

        Public Function GetConfiguredInfoProfiles(aSpecId As Decimal, Optional aSpecVersion As Decimal = 0) As List(Of InfoProfileHeaderDTO) Implements Specifications.ISpecification.GetConfiguredInfoProfiles

            Dim mSpec As RndvSp = Session.Context.RndvSp.FindFast(Session.Context, aSpecId, aSpecVersion)

            If mSpec Is Nothing Then
                Throw New BusinessException(GetTranslatedException("SpecificationNotExists"))
            End If

            ' Candidates are the info profile links that match the specification's FR and
            ' FR_VERSION.
            Dim mspecFrIps = (From x In Session.Context.RndvFrIp Where x.FR = mSpec.FR AndAlso x.FR_VERSION = mSpec.FR_VERSION).ToList()
            Dim requiredInfoProfiles As New List(Of InfoProfileHeaderDTO)

            For Each ip In mspecFrIps

                ' A link is kept when its frequency is SPECIFICATION, or MATERIAL_SPECIFICATION
                ' and AlreadyExist returns False for that IP. Because And does not short-circuit,
                ' AlreadyExist runs for every link, whatever its frequency.
                If (Not (ip.FREQ_TP = FrequencyType.SPECIFICATION) And Not (ip.FREQ_TP = FrequencyType.MATERIAL_SPECIFICATION And Not AlreadyExist(aSpecId, aSpecVersion, ip.IP))) Then
                    Continue For
                End If

                ' Several links can name the same IP; only the first one found adds a header.
                If (requiredInfoProfiles.Where(Function(z) z.ID = ip.IP).Any) Then
                    Continue For
                End If

                If ip Is Nothing Then
                    Continue For
                End If

                ' The navigable wrapper loads the info profile configuration behind the link, and
                ' CustomMapper copies it onto a new header DTO.
                Dim config As RndvIp = (New BusinessLayer.EF.Navigable.NavigableRndvFrIp(Session, ip, True)).RndvIp
                Dim newIp As New BusinessLayer.Interfaces.InfoProfileHeaderDTO()
                BusinessLayer.EF.Common.CustomMapper.Map(config, newIp)
                requiredInfoProfiles.Add(newIp)
            Next

            Return requiredInfoProfiles

        End Function

        ''' <summary>
        ''' Returns False as soon as any version of this id is modifiable or can get back to a
        ''' modifiable status; with no rows at all it returns True.
        ''' </summary>
        Public Function IsCreateNewVersionAllowed(id As Decimal) As Boolean Implements RnD.BusinessLayer.Interfaces.Belmebex.Specifications.ISpecification.IsCreateNewVersionAllowed
            ' Every stored version of the id is checked, not only the latest.
            Dim allStatuses = (From x In Session.Context.RndvSp Where x.SP = id).ToList()

            For Each status In allStatuses

                If status.ALLOW_MODIFY <> AllowModify.No Then Return False
                If CanGetBackToModifiableStatus(status) Then Return False

            Next

            Return True
        End Function

        ''' <summary>
        ''' An empty input gives an empty list, and the output keeps the input order. The Count
        ''' check only skips the loop.
        ''' </summary>
        Private Function UpdateTranslations(ByVal aTranslations As List(Of RndvSpLang)) As List(Of TranslationDTO)
            Dim trs As New List(Of TranslationDTO)
            If aTranslations.Count > 0 Then
                For Each tr In aTranslations
                    Dim translation As TranslationDTO = UpdateTranslation(tr.LanguageId, tr.DESCRIPTION)
                    trs.Add(translation)
                Next
            End If
            Return trs
        End Function

        ''' <summary>
        ''' This overload works like the RndvSpLang one but takes material language rows.
        ''' </summary>
        Private Function UpdateTranslations(ByVal aTranslations As List(Of RndvMaterialLang)) As List(Of TranslationDTO)
            Dim trs As New List(Of TranslationDTO)
            If aTranslations.Count > 0 Then
                For Each tr In aTranslations
                    Dim translation As TranslationDTO = UpdateTranslation(tr.LanguageId, tr.DESCRIPTION)
                    trs.Add(translation)
                Next
            End If
            Return trs
        End Function

        Private Function UpdateTranslation(ByVal aLanguageID As Decimal, ByVal aDescriptionValue As String) As TranslationDTO
            ' Each DTO gets its own list with a single entry whose key is mLocalizableProperty and
            ' whose value is the description.
            Dim tempTranslation As New TranslationDTO() With {.LanguageId = aLanguageID, .LocalizedProperties = New List(Of Common.Utilities.CustomKeyValuePair(Of String, String))}

            Dim localizedProp As New Common.Utilities.CustomKeyValuePair(Of String, String) _
                (mLocalizableProperty, aDescriptionValue)
            tempTranslation.LocalizedProperties.Add(localizedProp)

            Return tempTranslation
        End Function

    End Class
End Namespace
