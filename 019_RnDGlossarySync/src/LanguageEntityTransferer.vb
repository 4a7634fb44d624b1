' Copies the per-language translation rows of one entity to a matching entity held by a target
' unit of work. Before any row is written, its language id is remapped: the source language's
' short description is looked up in the target, and the language is created there with a new
' sequence id if it is missing. Transfer adds every source translation, update overwrites, adds or
' removes rows so the destination mirrors the source, and delete removes them all. Property values
' move by reflection over the localizable property list returned by the utils object.
Imports RnD.Common.DataLocalization
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums
Imports RnD.Model.EF.DataLocalization
Imports RnD.Model.EF
Imports RnD.Model.Repo.Interfaces
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Glossary.Sync.Exceptions
Imports System.Reflection

''' <summary>
''' The source unit of work is only read, for languages; the target one receives new languages and
''' the added or removed translations.
''' </summary>
Public Class LanguageEntityTransferer : Implements ILanguageEntityTransferer
    Dim TargetUnitOfWork As IUnitOfWork
    Dim SourceUnitOfWork As IUnitOfWork
    Dim LanguageTransferUtils As ILanguageTransferUtils

    Sub New(aSourceUnitOfWork As IUnitOfWork, aTargetUnitOfWork As IUnitOfWork, aLanguageTransferUtils As ILanguageTransferUtils)
        Me.TargetUnitOfWork = aTargetUnitOfWork
        Me.SourceUnitOfWork = aSourceUnitOfWork
        Me.LanguageTransferUtils = aLanguageTransferUtils
    End Sub

    ''' <summary>
    ''' Type and property list come from the source parent, so both parents must share an entity
    ''' type. Existing destination rows are not checked, so a language the destination already has
    ''' gets a second row.
    ''' </summary>
    Public Sub TransferLanguageEntities(aSourceParent As IHasLanguageEntity, aDestinationParent As IHasLanguageEntity) Implements ILanguageEntityTransferer.TransferLanguageEntities
        Dim LocalizedProperties = LanguageTransferUtils.GetLocalizableProperties(aSourceParent)
        Dim LanguageEntityType = LanguageTransferUtils.GetLanguageEntityType(aSourceParent)
        For Each LanguageEntity In aSourceParent.LanguageView
            Dim TargetLanguageId = MapLanguageId(LanguageEntity.LanguageId)
            AddLanguageEntity(LanguageEntity, aDestinationParent, TargetLanguageId, LocalizedProperties, LanguageEntityType)
        Next
    End Sub

    ''' <summary>
    ''' The type is resolved from the destination parent, since no source is given here.
    ''' </summary>
    Public Sub DeleteLanguageEntities(aDestinationParent As IHasLanguageEntity) Implements ILanguageEntityTransferer.DeleteLanguageEntities
        Dim LanguageEntityType = LanguageTransferUtils.GetLanguageEntityType(aDestinationParent)
        For Each LanguageEntity In aDestinationParent.LanguageView
            TargetUnitOfWork.RemoveFromDbSet(LanguageEntityType, LanguageEntity)
        Next
    End Sub


    Public Sub UpdateLanguageEntities(aSourceParent As IHasLanguageEntity, aDestinationParent As IHasLanguageEntity) Implements ILanguageEntityTransferer.UpdateLanguageEntities
        Dim LocalizedProperties = LanguageTransferUtils.GetLocalizableProperties(aSourceParent)
        Dim LanguageEntityType = LanguageTransferUtils.GetLanguageEntityType(aSourceParent)

        ' Copied to a list so matched rows can be struck off; what is left after the loop has no
        ' source counterpart. Example: source A,B and destination A,C gives A updated, B added, C
        ' removed.
        Dim DestinationLanguageEntities = aDestinationParent.LanguageView.ToList()

        For Each SourceLanguageEntity In aSourceParent.LanguageView
            Dim TargetLanguageId = MapLanguageId(SourceLanguageEntity.LanguageId)
            ' SingleOrDefault throws if the destination holds two rows for the same mapped
            ' language id.
            Dim TargetLanguageEntity = DestinationLanguageEntities.SingleOrDefault(Function(x) x.LanguageId = TargetLanguageId)
            If TargetLanguageEntity Is Nothing Then
                AddLanguageEntity(SourceLanguageEntity, aDestinationParent, TargetLanguageId, LocalizedProperties, LanguageEntityType)
            Else
                DestinationLanguageEntities.Remove(TargetLanguageEntity)
                For Each LocalizedProperty In LocalizedProperties
                    ' Only localizable properties are overwritten; the existing row keeps its keys
                    ' and language id.
                    LocalizedProperty.SetValue(TargetLanguageEntity, LocalizedProperty.GetValue(SourceLanguageEntity))
                Next
            End If
        Next
        'Delete all entities not corresponding to the source view
        For Each EntityToEliminate In DestinationLanguageEntities
            TargetUnitOfWork.RemoveFromDbSet(LanguageEntityType, EntityToEliminate)
        Next
    End Sub


    ''' <summary>
    ''' Keys come from the destination parent, not the source row, so the new row belongs to the
    ''' destination record; it is both attached to the parent and added to the target set.
    ''' </summary>
    Private Sub AddLanguageEntity(aItemInSource As ILanguageEntity, aDestinationParent As IHasLanguageEntity, aTragetLanguageId As Decimal, aLocalizableProperties As List(Of PropertyInfo), aLanguageEntityType As Type)
        Dim NewLanguageEntity = LanguageTransferUtils.CreateLanguageEntityInstance(aLanguageEntityType)
        'Copy primary key values
        LanguageTransferUtils.MapPrimaryKeys(aDestinationParent, NewLanguageEntity)
        'Set the language id
        NewLanguageEntity.LanguageId = aTragetLanguageId
        'Copy property values
        For Each LocalizedProperty In aLocalizableProperties
            LocalizedProperty.SetValue(NewLanguageEntity, LocalizedProperty.GetValue(aItemInSource))
        Next
        'Attach the current translation to the parent
        aDestinationParent.AttachLanguageEntity(NewLanguageEntity)
        'Add the translation to the context
        TargetUnitOfWork.AddToDbSet(aLanguageEntityType, NewLanguageEntity)
    End Sub

    ''' <summary>
    ''' Ids differ between databases, so the short description is the link. Example: source id 3
    ''' with short description X returns the target id whose short description is X, or the id of a
    ''' newly created target language. An unknown source id raises SynchronizationException.
    ''' </summary>
    Private Function MapLanguageId(aSourceLanguageId As Decimal) As Decimal

        Dim SourceLanguage = GetSourceLanguageEntity(aSourceLanguageId)
        If SourceLanguage Is Nothing Then
            Throw New SynchronizationException("Language with id {0} no found in source database", aSourceLanguageId.ToString)
        End If
        Dim ShortDesc = SourceLanguage.SHORT_DESC
        Dim TargetLanguage = GetTargetLanguageEntity(ShortDesc)
        If TargetLanguage Is Nothing Then
            TargetLanguage = TransferLanguage(SourceLanguage)
        End If
        Return TargetLanguage.LANGUAGE
    End Function

    Private Function GetSourceLanguageEntity(aSourceLanguageId As Decimal) As RndvLang
        Dim Result = SourceUnitOfWork.LanguagesRepository.ReadLocal.SingleOrDefault(Function(x) x.LANGUAGE = aSourceLanguageId)
        If Result Is Nothing Then
            Result = SourceUnitOfWork.LanguagesRepository.Read.SingleOrDefault(Function(x) x.LANGUAGE = aSourceLanguageId)
        End If
        Return Result
    End Function

    ''' <summary>
    ''' ReadLocal is searched before Read, so a language created by TransferLanguage earlier in this
    ''' unit of work is found again if ReadLocal includes pending additions.
    ''' </summary>
    Private Function GetTargetLanguageEntity(aLangShortDescription As String) As RndvLang
        Dim Result = TargetUnitOfWork.LanguagesRepository.ReadLocal.SingleOrDefault(Function(x) x.SHORT_DESC = aLangShortDescription)
        If Result Is Nothing Then
            Result = TargetUnitOfWork.LanguagesRepository.Read.SingleOrDefault(Function(x) x.SHORT_DESC = aLangShortDescription)
        End If
        Return Result
    End Function

    Private Function TransferLanguage(aSourceLanguage As RndvLang) As RndvLang
        Dim NewLanguage As New RndvLang
        NewLanguage.DESCRIPTION = aSourceLanguage.DESCRIPTION
        NewLanguage.SHORT_DESC = aSourceLanguage.SHORT_DESC
        'Give the new language a sequence id
        NewLanguage.LANGUAGE = TargetUnitOfWork.GetSequence(Of RndvLang)()
        TargetUnitOfWork.LanguagesRepository.Create(NewLanguage)
        Return NewLanguage
    End Function
End Class
