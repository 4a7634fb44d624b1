' Copies an attribute definition (RndvAu) from a source unit of work to a target one, filling in
' the hooks that GenericTransferObjectWithversioning leaves open: a shallow copy of the source
' row, the target repositories, key assignment, history fields and related data. The related SQL
' text row and list-value rows take their AU and VERSION from NewTargetObjectToTransfer, so that
' object must be set before TransferRelatedData runs. Associations, access rights and operational
' lifecycles are deliberately no-ops for attribute definitions.
Imports System.Linq.Expressions
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF
Imports RnD.Model.Repo.Interfaces
Imports RnD.Model.EF.DataLocalization

Namespace TransferObjects
    Public Class AuTransferObject
        Inherits GenericTransferObjectWithversioning(Of RndvAu, RndvAuHs)

        Protected Overrides Property GetAssociationsInvoked As Boolean
        ''' <summary>
        ''' Property name resolved from a lambda rather than a literal, so a rename of VALUE breaks
        ''' the build instead of the lookup; computed once and shared by all instances.
        ''' </summary>
        Protected Shared Property GeneralMainValuePropertyName As String = Utils.GetPropertyName(Of IHasLocalizableValue, String)(Function(y) y.VALUE)
        ''' <summary>
        ''' Alternative property name passed alongside the general one when locating the
        ''' default-language value property in TransferRndvAuList.
        ''' </summary>
        Protected Shared Property LookUpMainValuePropertyName As String = Utils.GetPropertyName(Of RndvLu, String)(Function(y) y.STRING_VAL)

        Public Sub New(aSourceSyncObjectDTO As SyncObjectDTO, aSourceUoW As IUnitOfWork, aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon, aStatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer)
            MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
            GetAssociationsInvoked = False
        End Sub

        Public Sub New(aEntity As RndvAu, aSourceUoW As IUnitOfWork, aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon, aStatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer)
            ' Builds the sync descriptor from an already loaded entity, using its short
            ' description and version and fixing the type to Attribute.
            MyBase.New(New SyncObjectDTO With {
                               .ShortDescription = aEntity.SHORT_DESC,
                               .Type = ObjectType.Attribute,
                               .Version = aEntity.VERSION
                       }, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
            GetAssociationsInvoked = False
        End Sub

        Public Sub New()
            MyBase.New()
            GetAssociationsInvoked = False
        End Sub

        ''' <summary>
        ''' Copies scalar columns only; the AU key and navigation data such as RndvAuSql are left
        ''' out, the key being set through SetSpecificEntityProperties.
        ''' </summary>
        Protected Overrides Function GetSourceObjectShallowCopy() As RndvAu
            Return New RndvAu With {
                               .ACTIVE = ObjectFromSourceDB.ACTIVE,
                               .ALLOW_MODIFY = ObjectFromSourceDB.ALLOW_MODIFY,
                               .AU_CLASS = ObjectFromSourceDB.AU_CLASS,
                               .CF_VALUE = ObjectFromSourceDB.CF_VALUE,
                               .DEFAULT_VALUE = ObjectFromSourceDB.DEFAULT_VALUE,
                               .DESCRIPTION = ObjectFromSourceDB.DESCRIPTION,
                               .EFFECTIVE_FROM = ObjectFromSourceDB.EFFECTIVE_FROM,
                               .EFFECTIVE_TILL = ObjectFromSourceDB.EFFECTIVE_TILL,
                               .INHERIT_AU = ObjectFromSourceDB.INHERIT_AU,
                               .IS_PROTECTED = ObjectFromSourceDB.IS_PROTECTED,
                               .LAST_COMMENT = ObjectFromSourceDB.LAST_COMMENT,
                               .LC = ObjectFromSourceDB.LC,
                               .LC_VERSION = ObjectFromSourceDB.LC_VERSION,
                               .LOG_HS = ObjectFromSourceDB.LOG_HS,
                               .NEW_VAL_ALLOWED = ObjectFromSourceDB.NEW_VAL_ALLOWED,
                               .RUN_MODE = ObjectFromSourceDB.RUN_MODE,
                               .SERVICE = ObjectFromSourceDB.SERVICE,
                               .SHORT_DESC = ObjectFromSourceDB.SHORT_DESC,
                               .SHORTCUT = ObjectFromSourceDB.SHORTCUT,
                               .SINGLE_VALUED = ObjectFromSourceDB.SINGLE_VALUED,
                               .SS = ObjectFromSourceDB.SS,
                               .STORE_DB = ObjectFromSourceDB.STORE_DB,
                               .VALUE_LIST_TP = ObjectFromSourceDB.VALUE_LIST_TP,
                               .VERSION = ObjectFromSourceDB.VERSION,
                               .COMMENT_REQUIRED = ObjectFromSourceDB.COMMENT_REQUIRED,
                               .UNIT = ObjectFromSourceDB.UNIT,
                               .FORMAT = ObjectFromSourceDB.FORMAT,
                               .DSP_TP = ObjectFromSourceDB.DSP_TP
                       }
        End Function

        Protected Overrides ReadOnly Property TargetObjectHistoryRepository As IRepository(Of RndvAuHs)
            Get
                Return TargetUnitOfWork.AttributeHistoryRepository
            End Get
        End Property

        Protected Overrides ReadOnly Property TargetObjectRepository As IRepository(Of RndvAu)
            Get
                Return TargetUnitOfWork.AttributeDefinitionRepository
            End Get
        End Property

        ''' <summary>
        ''' Overload that gives the target entity a supplied ID as its AU key.
        ''' </summary>
        Protected Overrides Sub SetSpecificEntityProperties(ByVal aTargetEntity As RndvAu, ByVal aID As Decimal)
            aTargetEntity.AU = aID
        End Sub

        ''' <summary>
        ''' Overload that keeps the source entity's AU key on the target.
        ''' </summary>
        Protected Overrides Sub SetSpecificEntityProperties(ByVal aTargetEntity As RndvAu, ByVal aSourceEntity As RndvAu)
            aTargetEntity.AU = aSourceEntity.AU
        End Sub

        ''' <summary>
        ''' The history row mirrors the target's AU and VERSION, and WHAT records the transfer using
        ''' the description text of What.AuTransferred.
        ''' </summary>
        Protected Overrides Sub SetSpecificHistoryEntityProperties(ByVal aTargetEntity As RndvAu, aTargetHistoryEntity As RndvAuHs)
            aTargetHistoryEntity.AU = aTargetEntity.AU
            aTargetHistoryEntity.VERSION = aTargetEntity.VERSION
            aTargetHistoryEntity.WHAT = What.AuTransferred.GetDescription()
        End Sub

        Protected Overrides Function GetAssociatedTransferObjects() As List(Of ITransferObject)
            ' Attribute definitions have no associated transfer objects; Nothing is returned, not
            ' an empty list.
            Return Nothing
        End Function

        Protected Overrides Sub TransferAssociations()
            ' nothing to do here
        End Sub

        ''' <summary>
        ''' SQL text first, then list values; both key their new rows on NewTargetObjectToTransfer.
        ''' </summary>
        Protected Overrides Sub TransferRelatedData()
            TransferRndvAuSql()
            TransferRndvAuList()
        End Sub

        Protected Overrides Sub GetAccessRights(ByVal aSourceEntity As RndvAu)
            ' Attribute defs don't have access rights.
        End Sub

        Protected Overrides Sub SetNewTargetObjectToTransfer(aTransferObject As Object)
            ' The argument is cast to AuTransferObject, so any other type raises
            ' InvalidCastException.
            NewTargetObjectToTransfer = CType(aTransferObject, AuTransferObject).NewTargetObjectToTransfer
        End Sub

        Protected Overrides Sub OperationalLifecycleExists()
            ' Attributes do not have LCs
        End Sub

        Protected Overrides Sub ResolveOperationalLifecycle(ByRef aObjectFromSourceDB As RndvAu)
            ' Do nothing
        End Sub

        Private Sub TransferRndvAuSql()
            ' An attribute may have no SQL row; when present, exactly one copy is created with the
            ' target's AU and VERSION.
            If ObjectFromSourceDB.RndvAuSql IsNot Nothing Then
                Dim auSqlToCreate As New RndvAuSql With {.AU = NewTargetObjectToTransfer.AU, .VERSION = NewTargetObjectToTransfer.VERSION, .SQLTEXT = ObjectFromSourceDB.RndvAuSql.SQLTEXT}
                TargetUnitOfWork.AttributeDefinitionSqlTypeRepository.Create(auSqlToCreate)
            End If
        End Sub

        Private Sub TransferRndvAuList()
            Dim auListType As Type = GetType(RndvAuList)
            ' Filters on both AU and VERSION so list values of other versions of the same
            ' attribute are not copied.
            Dim auListsFromSourceDB As RndvAuList() = SourceUnitOfWork.AttributeDefinitionListTypeRepository.Read() _
                .Where(Function(x) x.AU = ObjectFromSourceDB.AU AndAlso x.VERSION = ObjectFromSourceDB.VERSION).ToArray()

            If auListsFromSourceDB Is Nothing OrElse auListsFromSourceDB.Count <= 0 Then
                Return
            End If

            ' Example: source AU 12, version 3 with list rows SEQ 1 and 2 gives two new rows under
            ' the target's AU and VERSION, each keeping its SEQ and VALUE.
            For Each auListFromSourceDB In auListsFromSourceDB
                Dim newAuList As New RndvAuList With {
                    .AU = NewTargetObjectToTransfer.AU,
                    .VERSION = NewTargetObjectToTransfer.VERSION,
                    .SEQ = auListFromSourceDB.SEQ,
                    .VALUE = auListFromSourceDB.VALUE
                }
                ' Finds the property that holds the default-language value on RndvAuList, trying
                ' the two names above, and writes the source VALUE into it.
                LanguageCreator.GetDefaultLanguageProperty(auListType, GeneralMainValuePropertyName, LookUpMainValuePropertyName).SetValue(newAuList, auListFromSourceDB.VALUE)
                TargetUnitOfWork.AttributeDefinitionListTypeRepository.Create(newAuList)
                ' Runs after Create so the localized values of the source row are attached to the
                ' newly created list row.
                TransferLanguageEntities(auListFromSourceDB, newAuList)
            Next auListFromSourceDB
        End Sub

    End Class
End Namespace
