' Synchronises one layout and its dependent rows from a source unit of work into a target unit of
' work, as a layout-specific subclass of a generic versioned transfer object whose overridden
' hooks supply repositories, key handling and related-data steps. The layout row is copied field
' by field, and its detail, BOM header detail and preference rows are written under the target
' layout id taken from NewTargetObjectToTransfer. Column references stored as "prefix, separator,
' number" strings are translated from source ids to target ids by matching SHORT_DESC, and a
' reference missing on either side aborts with a SynchronizationException. Attributes referenced
' by layout columns are returned as separate associated transfer objects.
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Glossary.Sync.Common
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.Repo.Interfaces
Imports RnD.Common.Enums
Imports RnD.Common.Utilities
Imports RnD.Glossary.Sync.Exceptions
Imports RnD.Glossary.Sync.Comparers

Namespace TransferObjects
    Public Class LyTransferObject
        Inherits GenericTransferObjectWithversioning(Of RndvLy, RndvLyHs)

        ''' <summary>
        ''' Builds the transfer object from an existing sync descriptor and passes every dependency
        ''' straight to the base class.
        ''' </summary>
        Sub New(aSourceSyncObjectDTO As SyncObjectDTO, aSourceUoW As IUnitOfWork, aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon, aStatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer)
            MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
        End Sub

        ''' <summary>
        ''' Builds the sync descriptor from a layout entity: its SHORT_DESC, VERSION and LY_TP are
        ''' copied, and Type is fixed to LAYOUT, so the object can be identified by description and
        ''' version rather than by database id.
        ''' </summary>
        Sub New(aEntity As RndvLy, aSourceUoW As IUnitOfWork, aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon, aStatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer)
            MyBase.New(New SyncObjectDTO() With {.ShortDescription = aEntity.SHORT_DESC, .Type = ObjectType.LAYOUT, .Version = aEntity.VERSION, .LayoutType = aEntity.LY_TP}, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
        End Sub

        ''' <summary>
        ''' Parameterless constructor; leaves all dependencies to whatever the base parameterless
        ''' constructor sets up.
        ''' </summary>
        Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Copies only the scalar columns of the source layout, including its LY id, into a new
        ''' detached RndvLy. Navigation collections such as RndvLyDetails are not copied; they are
        ''' written separately by TransferRelatedData.
        ''' </summary>
        Protected Overrides Function GetSourceObjectShallowCopy() As RndvLy
            Return New RndvLy() With {
                .LY = ObjectFromSourceDB.LY,
                .SHORT_DESC = ObjectFromSourceDB.SHORT_DESC,
                .LY_TP = ObjectFromSourceDB.LY_TP,
                .VERSION = ObjectFromSourceDB.VERSION,
                .EFFECTIVE_FROM = ObjectFromSourceDB.EFFECTIVE_FROM,
                .EFFECTIVE_TILL = ObjectFromSourceDB.EFFECTIVE_TILL,
                .LOG_HS = ObjectFromSourceDB.LOG_HS,
                .ALLOW_MODIFY = ObjectFromSourceDB.ALLOW_MODIFY,
                .ACTIVE = ObjectFromSourceDB.ACTIVE,
                .LC = ObjectFromSourceDB.LC,
                .LC_VERSION = ObjectFromSourceDB.LC_VERSION,
                .SS = ObjectFromSourceDB.SS,
                .TRANSFERRED = ObjectFromSourceDB.TRANSFERRED
            }
        End Function

        ''' <summary>
        ''' Layout rows are written through the target unit of work's layout repository.
        ''' </summary>
        Protected Overrides ReadOnly Property TargetObjectRepository As IRepository(Of RndvLy)
            Get
                Return TargetUnitOfWork.LayoutRepository
            End Get
        End Property

        ''' <summary>
        ''' History rows of type RndvLyHs go to the target's layout history repository.
        ''' </summary>
        Protected Overrides ReadOnly Property TargetObjectHistoryRepository As IRepository(Of RndvLyHs)
            Get
                Return TargetUnitOfWork.LayoutHistoryRepository
            End Get
        End Property

        ''' <summary>
        ''' Overload used when the target row gets an id supplied by the caller; only the LY key is
        ''' layout-specific.
        ''' </summary>
        Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvLy, aID As Decimal)
            aTargetEntity.LY = aID
        End Sub

        ''' <summary>
        ''' Overload that keeps the source id: the target layout takes the same LY value as the
        ''' source layout.
        ''' </summary>
        Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvLy, aSourceEntity As RndvLy)
            aTargetEntity.LY = aSourceEntity.LY
        End Sub

        ''' <summary>
        ''' Links the history row to the target layout by LY and VERSION. WHAT is always set to the
        ''' CREA description here, whatever operation is being recorded.
        ''' </summary>
        Protected Overrides Sub SetSpecificHistoryEntityProperties(aTargetEntity As RndvLy, aTargetHistoryEntity As RndvLyHs)
            aTargetHistoryEntity.LY = aTargetEntity.LY
            aTargetHistoryEntity.VERSION = aTargetEntity.VERSION
            aTargetHistoryEntity.WHAT = What.CREA.GetDescription
        End Sub

        ''' <summary>
        ''' Fills AssociatedAttributes from the layout's columns, appends them to
        ''' AssociatedTransferObjects and marks the associations as fetched. Both lists are appended
        ''' to, not cleared, on each call.
        ''' </summary>
        Protected Overrides Function GetAssociatedTransferObjects() As List(Of ITransferObject)
            GetAssociatedAttributes()
            AssociatedTransferObjects.AddRange(AssociatedAttributes)
            GetAssociationsInvoked = True
            Return AssociatedTransferObjects
        End Function

        ''' <summary>
        ''' Layouts have no association rows of their own to transfer; referenced attributes are
        ''' handled as associated transfer objects instead.
        ''' </summary>
        Protected Overrides Sub TransferAssociations()
        End Sub

        ''' <summary>
        ''' Writes the dependent rows in a fixed order: details, then BOM header details, then
        ''' preferences. Each step stamps new rows with the LY of NewTargetObjectToTransfer, so that
        ''' object must already hold the target layout before this runs.
        ''' </summary>
        Protected Overrides Sub TransferRelatedData()
            TransferLyDetails()
            TransferLyBomHeaderDetails()
            TransferLyPref()
        End Sub

        ''' <summary>
        ''' No access-right details are collected for layouts; EventDetails is set to an empty array
        ''' and aSourceEntity is not read.
        ''' </summary>
        Protected Overrides Sub GetAccessRights(aSourceEntity As RndvLy)
            Dim lEventDetails As New List(Of CustomKeyValuePair(Of String, Object))()
            EventDetails = lEventDetails.ToArray()
        End Sub

        ''' <summary>
        ''' Takes over the target object of another transfer object. The argument must be a
        ''' LyTransferObject, otherwise CType throws an InvalidCastException.
        ''' </summary>
        Protected Overrides Sub SetNewTargetObjectToTransfer(aTransferObject As Object)
            NewTargetObjectToTransfer = CType(aTransferObject, LyTransferObject).NewTargetObjectToTransfer
        End Sub

        ''' <summary>
        ''' No operational lifecycle check applies to layouts.
        ''' </summary>
        Protected Overrides Sub OperationalLifecycleExists()
        End Sub

        ''' <summary>
        ''' Layouts need no lifecycle resolution, so the source entity is left unchanged.
        ''' </summary>
        Protected Overrides Sub ResolveOperationalLifecycle(ByRef aObjectFromSourceDB As RndvLy)
        End Sub

        ''' <summary>
        ''' Set to True by GetAssociatedTransferObjects once the associated attributes have been
        ''' collected.
        ''' </summary>
        Protected Overrides Property GetAssociationsInvoked As Boolean = False

        ''' <summary>
        ''' Attribute transfer objects found through the layout's columns; filled by
        ''' GetAssociatedAttributes and appended to AssociatedTransferObjects.
        ''' </summary>
        Protected Property AssociatedAttributes As List(Of ITransferObject) = New List(Of ITransferObject)

        ''' <summary>
        ''' Wraps each distinct referenced attribute in an AuTransferObject that shares this
        ''' object's source and target units of work and helpers, so the attributes are synchronised
        ''' in the same run.
        ''' </summary>
        Private Sub GetAssociatedAttributes()
            Dim lSetOfAssociatedRndvAu As HashSet(Of RndvAu) = GetSetOfAssociatedRndvAu()

            For Each lRndvAu As RndvAu In lSetOfAssociatedRndvAu
                AssociatedAttributes.Add(New AuTransferObject(lRndvAu, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
            Next
        End Sub

        ''' <summary>
        ''' Scans the source layout's detail rows for COL_TP values of the form ColumnLayout prefix,
        ''' foreign-key separator, decimal id. For each match the attribute is loaded from the
        ''' source with version -1 through SyncCommon. The HashSet uses AttributeDefinitionComparer,
        ''' so two columns pointing at the same attribute yield one entry.
        ''' </summary>
        Private Function GetSetOfAssociatedRndvAu() As HashSet(Of RndvAu)
            Dim lListOfAssociatedRndvAu As New HashSet(Of RndvAu)(New AttributeDefinitionComparer)

            For Each lRndvLyDetails In ObjectFromSourceDB.RndvLyDetails
                ' Splits on the foreign-key separator; values without exactly one separator give a
                ' part count other than 2 and are skipped.
                Dim lSplittedColTp() = lRndvLyDetails.COL_TP.Split(DisplayFormat.ForeignKey.GetDescription())

                If lSplittedColTp.Count() = 2 Then
                    ' Example: a COL_TP made of the ColumnLayout prefix, the separator and "42"
                    ' splits into two parts, the prefix matches and "42" parses, so the attribute
                    ' with assoc id 42 is fetched. A non-numeric second part fails TryParse and
                    ' the column is ignored.
                    Dim lParsedDecimal As Decimal = -1

                    If lSplittedColTp(0).Equals(LayoutColumnType.ColumnLayout.GetDescription()) AndAlso Decimal.TryParse(lSplittedColTp(1), lParsedDecimal) Then
                        Dim lRndvAu As RndvAu = SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, lParsedDecimal, -1)
                        lListOfAssociatedRndvAu.Add(lRndvAu)
                    End If
                End If
            Next

            Return lListOfAssociatedRndvAu
        End Function

        ''' <summary>
        ''' Synchronises detail rows in two passes, matching source and target rows by VERSION and
        ''' SEQ. The first pass creates missing rows and updates changed ones; the second deletes
        ''' target rows that no longer exist in the source.
        ''' </summary>
        Private Sub TransferLyDetails()
            ' A source layout with no detail rows skips straight to the deletion pass, which then
            ' removes every target detail row.
            If ObjectFromSourceDB.RndvLyDetails IsNot Nothing AndAlso ObjectFromSourceDB.RndvLyDetails.Count > 0 Then
                For Each lRndvLyDetails In ObjectFromSourceDB.RndvLyDetails
                    ' When ObjectFromTargetDB is Nothing, GetLyDetail returns Nothing, so every
                    ' source detail is created as new.
                    Dim lRndvLyDetailstoTransfer = GetLyDetail(ObjectFromTargetDB, lRndvLyDetails.VERSION, lRndvLyDetails.SEQ)

                    If lRndvLyDetailstoTransfer Is Nothing Then
                        ' New rows copy the source values, then have their column references
                        ' remapped to target ids and their LY replaced by the target layout's id;
                        ' the copied VERSION and SEQ stay, keeping the match key stable on later
                        ' runs.
                        Dim lNewRndvLyDetails As RndvLyDetails = GetShallowCopyRndvLyDetails(lRndvLyDetails)
                        lNewRndvLyDetails.COL_ID = GetColumnWithUpdatedReferenceId(lNewRndvLyDetails.COL_ID)
                        lNewRndvLyDetails.COL_TP = GetColumnWithUpdatedReferenceId(lNewRndvLyDetails.COL_TP)
                        lNewRndvLyDetails.LY = CType(NewTargetObjectToTransfer, RndvLy).LY

                        TargetUnitOfWork.LayoutDetailsRepository.Create(lNewRndvLyDetails)
                        ' Language entities are transferred from the source detail to the new
                        ' target detail, after it has been created in the repository.
                        TransferLanguageEntities(lRndvLyDetails, lNewRndvLyDetails)
                    Else
                        ' The row to update is read again from the target repository by the target
                        ' layout's LY plus the matched VERSION and SEQ, rather than using the
                        ' instance found in ObjectFromTargetDB.
                        Dim lRndvLyDetailsToUpdate As RndvLyDetails = TargetUnitOfWork.LayoutDetailsRepository.Read.Where(Function(x) x.LY = ObjectFromTargetDB.LY AndAlso x.VERSION = lRndvLyDetailstoTransfer.VERSION AndAlso x.SEQ = lRndvLyDetailstoTransfer.SEQ).FirstOrDefault
                        ' The comparison remaps source references first, so it can throw
                        ' SynchronizationException if a referenced definition is missing in either
                        ' database.
                        Dim lIsEqual As Boolean = CompareLyDetails(lRndvLyDetails, lRndvLyDetailsToUpdate)

                        If Not lIsEqual Then
                            ' Only rows that differ are updated, which avoids writing unchanged
                            ' details back to the target.
                            UpdateRndvLyDetails(lRndvLyDetails, lRndvLyDetailsToUpdate)
                            TargetUnitOfWork.LayoutDetailsRepository.Update(lRndvLyDetailsToUpdate)
                        End If
                    End If
                Next lRndvLyDetails
            End If

            If ObjectFromTargetDB IsNot Nothing AndAlso ObjectFromTargetDB.RndvLyDetails IsNot Nothing AndAlso ObjectFromTargetDB.RndvLyDetails.Count > 0 Then
                ' Iterates by index from the end so that, if Delete also removes the row from this
                ' collection, the indices still to be visited are not shifted.
                For lx = ObjectFromTargetDB.RndvLyDetails.Count - 1 To 0 Step -1
                    Dim lRndvLyDetail As RndvLyDetails = ObjectFromTargetDB.RndvLyDetails(lx)
                    Dim lRndvLyDetailstoTransfer = GetLyDetail(ObjectFromSourceDB, lRndvLyDetail.VERSION, lRndvLyDetail.SEQ)

                    ' A target row whose VERSION and SEQ have no counterpart in the source layout
                    ' is deleted.
                    If lRndvLyDetailstoTransfer Is Nothing Then
                        TargetUnitOfWork.LayoutDetailsRepository.Delete(lRndvLyDetail)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Creates one target BOM header detail per source row, with remapped column references and
        ''' the target layout's LY. Unlike the detail rows, no existing target row is looked up,
        ''' updated or deleted here.
        ''' </summary>
        Private Sub TransferLyBomHeaderDetails()
            If ObjectFromSourceDB.RndvLyBomHeaderDetails IsNot Nothing AndAlso ObjectFromSourceDB.RndvLyBomHeaderDetails.Count > 0 Then
                For Each lRndvLyBomHeaderDetails In ObjectFromSourceDB.RndvLyBomHeaderDetails
                    Dim lBomHeaderDetailstoTransfer As RndvLyBomHeaderDetails = GetShallowCopyRndvLyBomHeaderDetails(lRndvLyBomHeaderDetails)
                    lBomHeaderDetailstoTransfer.COL_ID = GetColumnWithUpdatedReferenceId(lBomHeaderDetailstoTransfer.COL_ID)
                    lBomHeaderDetailstoTransfer.COL_TP = GetColumnWithUpdatedReferenceId(lBomHeaderDetailstoTransfer.COL_TP)
                    lBomHeaderDetailstoTransfer.LY = CType(NewTargetObjectToTransfer, RndvLy).LY

                    TargetUnitOfWork.LayoutBomHeaderDetailsRepository.Create(lBomHeaderDetailstoTransfer)
                    ' Language entities follow each BOM header detail, pairing the source row with
                    ' its newly created copy.
                    TransferLanguageEntities(lRndvLyBomHeaderDetails, lBomHeaderDetailstoTransfer)
                Next lRndvLyBomHeaderDetails
            End If
        End Sub

        ''' <summary>
        ''' Preferences are read from the source repository, not the layout's navigation collection,
        ''' filtered by the source layout's LY and VERSION, and each is created in the target under
        ''' the target layout's LY. Existing target preferences are not checked.
        ''' </summary>
        Private Sub TransferLyPref()
            Dim lDataFromSource As IQueryable(Of RndvLyPref) = SourceUnitOfWork.LayoutPreferencesRepository.Read.Where(Function(x) x.LY = ObjectFromSourceDB.LY AndAlso x.VERSION = ObjectFromSourceDB.VERSION)

            ' The query is enumerated twice: once by Any() and again by For Each.
            If lDataFromSource IsNot Nothing AndAlso lDataFromSource.Any() Then
                For Each lRndvLyPref In lDataFromSource
                    Dim lRndvLyPrefToTransfer As RndvLyPref = GetShallowCopyRndvLyPref(lRndvLyPref)
                    lRndvLyPrefToTransfer.LY = CType(NewTargetObjectToTransfer, RndvLy).LY

                    TargetUnitOfWork.LayoutPreferencesRepository.Create(lRndvLyPrefToTransfer)
                Next lRndvLyPref
            End If
        End Sub

        ''' <summary>
        ''' Returns the first detail of the given layout with matching VERSION and SEQ, or Nothing
        ''' when the layout, its detail collection, or a match is absent. Works for both source and
        ''' target layouts, which is how both passes of TransferLyDetails find counterparts.
        ''' </summary>
        Private Function GetLyDetail(aObjectFromDB As RndvLy, aVersion As Decimal, aSeq As Decimal) As RndvLyDetails
            If aObjectFromDB IsNot Nothing AndAlso aObjectFromDB.RndvLyDetails IsNot Nothing AndAlso aObjectFromDB.RndvLyDetails.Count > 0 Then
                Dim lRndvLyDetailsRetrieved As IEnumerable(Of RndvLyDetails) = aObjectFromDB.RndvLyDetails.Where(Function(x) x.VERSION = aVersion AndAlso x.SEQ = aSeq)
                If lRndvLyDetailsRetrieved IsNot Nothing AndAlso lRndvLyDetailsRetrieved.Count > 0 Then
                    Return lRndvLyDetailsRetrieved.First
                End If
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Copies the scalar columns of a detail row. LY, COL_ID and COL_TP still hold source
        ''' values here, so callers overwrite them before storing the copy in the target.
        ''' </summary>
        Private Function GetShallowCopyRndvLyDetails(aRndvLyDetails As RndvLyDetails) As RndvLyDetails
            Return New RndvLyDetails() With {
                .LY = aRndvLyDetails.LY,
                .VERSION = aRndvLyDetails.VERSION,
                .SEQ = aRndvLyDetails.SEQ,
                .COL_AGGREGATE = aRndvLyDetails.COL_AGGREGATE,
                .COL_ID = aRndvLyDetails.COL_ID,
                .COL_TP = aRndvLyDetails.COL_TP,
                .COL_LEN = aRndvLyDetails.COL_LEN,
                .DISP_TITLE = aRndvLyDetails.DISP_TITLE,
                .DISP_STYLE = aRndvLyDetails.DISP_STYLE,
                .DSP_TP = aRndvLyDetails.DSP_TP,
                .DISP_WIDTH = aRndvLyDetails.DISP_WIDTH,
                .DISP_FORMAT = aRndvLyDetails.DISP_FORMAT,
                .COL_ORDER = aRndvLyDetails.COL_ORDER,
                .COL_ASC = aRndvLyDetails.COL_ASC,
                .COL_ALIGNMENT_HEADER = aRndvLyDetails.COL_ALIGNMENT_HEADER,
                .COL_ALIGNMENT = aRndvLyDetails.COL_ALIGNMENT,
                .COL_HIDDEN = aRndvLyDetails.COL_HIDDEN,
                .COL_PROTECTED = aRndvLyDetails.COL_PROTECTED,
                .COL_FROZEN = aRndvLyDetails.COL_FROZEN,
                .COL_RESIZABLE = aRndvLyDetails.COL_RESIZABLE,
                .COL_FILTER = aRndvLyDetails.COL_FILTER
            }
        End Function

        ''' <summary>
        ''' Same shallow copy for BOM header details, with the extra POS_X and POS_Y position
        ''' columns; the caller remaps LY, COL_ID and COL_TP.
        ''' </summary>
        Private Function GetShallowCopyRndvLyBomHeaderDetails(aRndvLyBomHeaderDetails As RndvLyBomHeaderDetails) As RndvLyBomHeaderDetails
            Return New RndvLyBomHeaderDetails() With {
                .LY = aRndvLyBomHeaderDetails.LY,
                .VERSION = aRndvLyBomHeaderDetails.VERSION,
                .SEQ = aRndvLyBomHeaderDetails.SEQ,
                .COL_ID = aRndvLyBomHeaderDetails.COL_ID,
                .COL_TP = aRndvLyBomHeaderDetails.COL_TP,
                .COL_LEN = aRndvLyBomHeaderDetails.COL_LEN,
                .DISP_TITLE = aRndvLyBomHeaderDetails.DISP_TITLE,
                .DISP_STYLE = aRndvLyBomHeaderDetails.DISP_STYLE,
                .DSP_TP = aRndvLyBomHeaderDetails.DSP_TP,
                .DISP_WIDTH = aRndvLyBomHeaderDetails.DISP_WIDTH,
                .DISP_FORMAT = aRndvLyBomHeaderDetails.DISP_FORMAT,
                .COL_ORDER = aRndvLyBomHeaderDetails.COL_ORDER,
                .COL_ASC = aRndvLyBomHeaderDetails.COL_ASC,
                .COL_ALIGNMENT_HEADER = aRndvLyBomHeaderDetails.COL_ALIGNMENT_HEADER,
                .COL_ALIGNMENT = aRndvLyBomHeaderDetails.COL_ALIGNMENT,
                .COL_HIDDEN = aRndvLyBomHeaderDetails.COL_HIDDEN,
                .COL_PROTECTED = aRndvLyBomHeaderDetails.COL_PROTECTED,
                .COL_FROZEN = aRndvLyBomHeaderDetails.COL_FROZEN,
                .COL_RESIZABLE = aRndvLyBomHeaderDetails.COL_RESIZABLE,
                .COL_FILTER = aRndvLyBomHeaderDetails.COL_FILTER,
                .COL_AGGREGATE = aRndvLyBomHeaderDetails.COL_AGGREGATE,
                .POS_X = aRndvLyBomHeaderDetails.POS_X,
                .POS_Y = aRndvLyBomHeaderDetails.POS_Y
            }
        End Function

        ''' <summary>
        ''' Copies a preference row; LY is replaced by the caller, while VERSION, PREF_NAME and SEQ
        ''' are kept as in the source.
        ''' </summary>
        Private Function GetShallowCopyRndvLyPref(aRndvLyPref As RndvLyPref) As RndvLyPref
            Return New RndvLyPref() With {
                .LY = aRndvLyPref.LY,
                .VERSION = aRndvLyPref.VERSION,
                .PREF_NAME = aRndvLyPref.PREF_NAME,
                .SEQ = aRndvLyPref.SEQ,
                .PREF_VALUE = aRndvLyPref.PREF_VALUE
            }
        End Function

        ''' <summary>
        ''' Copies every non-key column from the source detail into the tracked target row. LY,
        ''' VERSION and SEQ are left alone because they identify the target row; COL_ID and COL_TP
        ''' are remapped to target ids.
        ''' </summary>
        Private Sub UpdateRndvLyDetails(aRndvLyDetails As RndvLyDetails, ByRef aRndvLyDetailsToUpdate As RndvLyDetails)
            aRndvLyDetailsToUpdate.COL_ID = GetColumnWithUpdatedReferenceId(aRndvLyDetails.COL_ID)
            aRndvLyDetailsToUpdate.COL_TP = GetColumnWithUpdatedReferenceId(aRndvLyDetails.COL_TP)
            aRndvLyDetailsToUpdate.COL_LEN = aRndvLyDetails.COL_LEN
            aRndvLyDetailsToUpdate.DISP_TITLE = aRndvLyDetails.DISP_TITLE
            aRndvLyDetailsToUpdate.DISP_STYLE = aRndvLyDetails.DISP_STYLE
            aRndvLyDetailsToUpdate.DSP_TP = aRndvLyDetails.DSP_TP
            aRndvLyDetailsToUpdate.DISP_WIDTH = aRndvLyDetails.DISP_WIDTH
            aRndvLyDetailsToUpdate.DISP_FORMAT = aRndvLyDetails.DISP_FORMAT
            aRndvLyDetailsToUpdate.COL_ORDER = aRndvLyDetails.COL_ORDER
            aRndvLyDetailsToUpdate.COL_ASC = aRndvLyDetails.COL_ASC
            aRndvLyDetailsToUpdate.COL_ALIGNMENT_HEADER = aRndvLyDetails.COL_ALIGNMENT_HEADER
            aRndvLyDetailsToUpdate.COL_ALIGNMENT = aRndvLyDetails.COL_ALIGNMENT
            aRndvLyDetailsToUpdate.COL_HIDDEN = aRndvLyDetails.COL_HIDDEN
            aRndvLyDetailsToUpdate.COL_PROTECTED = aRndvLyDetails.COL_PROTECTED
            aRndvLyDetailsToUpdate.COL_FROZEN = aRndvLyDetails.COL_FROZEN
            aRndvLyDetailsToUpdate.COL_RESIZABLE = aRndvLyDetails.COL_RESIZABLE
            aRndvLyDetailsToUpdate.COL_FILTER = aRndvLyDetails.COL_FILTER
            aRndvLyDetailsToUpdate.COL_AGGREGATE = aRndvLyDetails.COL_AGGREGATE
        End Sub

        ''' <summary>
        ''' Translates a column reference from source ids to target ids. Input that is Nothing or
        ''' empty, lacks exactly one separator, has a non-numeric id, or has an unrecognised prefix
        ''' is returned unchanged.
        ''' </summary>
        Private Function GetColumnWithUpdatedReferenceId(aColumn As String) As String
            Dim lColumnWithUpdatedReferenceId As String = aColumn

            If Not String.IsNullOrEmpty(aColumn) Then
                ' The same separator is used for COL_ID and COL_TP values, so one routine serves
                ' both columns.
                Dim lSplittedColTp = aColumn.Split(DisplayFormat.ForeignKey.GetDescription())

                If lSplittedColTp.Count = 2 Then
                    Dim lParsedDecimal As Decimal = -1

                    If Decimal.TryParse(lSplittedColTp(1), lParsedDecimal) Then
                        Dim lReferencedId As Decimal = -1

                        ' The method prefix comes from LayoutColumnId, while the attribute and
                        ' info field prefixes come from LayoutColumnType.
                        If lSplittedColTp(0).Equals(LayoutColumnId.AssociatedMethod.GetDescription()) Then
                            lReferencedId = GetReferencedMethodDefinitionIdFromTarget(lParsedDecimal)
                        ElseIf lSplittedColTp(0).Equals(LayoutColumnType.ColumnLayout.GetDescription()) Then
                            lReferencedId = GetReferencedAttributeDefinitionIdFromTarget(lParsedDecimal)
                        ElseIf lSplittedColTp(0).Equals(LayoutColumnType.ColumnInfofield.GetDescription()) Then
                            lReferencedId = GetReferencedInfoFieldDefinitionIdFromTarget(lParsedDecimal)
                        End If

                        ' The lookup helpers either return a found id or throw, so -1 remains only
                        ' when no prefix matched. Example: prefix, separator and "17", where
                        ' source id 17 maps to a target definition with id 305, becomes prefix,
                        ' separator and "305".
                        If lReferencedId > -1 Then
                            ' CChar keeps only the first character of the separator description
                            ' when rebuilding the value.
                            lColumnWithUpdatedReferenceId = lSplittedColTp(0) & CChar(DisplayFormat.ForeignKey.GetDescription()) & lReferencedId.ToString
                        End If
                    End If
                End If
            End If

            Return lColumnWithUpdatedReferenceId
        End Function

        ''' <summary>
        ''' Maps a source method definition id to the target id of the definition with the same
        ''' SHORT_DESC. Each failure is logged, then a SynchronizationException naming the
        ''' synchronised object is thrown, stopping the layout's transfer.
        ''' </summary>
        Private Function GetReferencedMethodDefinitionIdFromTarget(aId As Decimal) As Decimal
            Dim lRefMethodTargetId As Decimal = -1
            Dim lMethodDefinitionInSource = SourceUnitOfWork.MethodDefinitionRepository.Read.Where(Function(x) x.MT = aId).FirstOrDefault

            If lMethodDefinitionInSource IsNot Nothing Then
                ' Definitions are matched across databases by SHORT_DESC, because ids differ
                ' between them; the first match is used if several share a description.
                Dim lMethodDefinitionInTarget = TargetUnitOfWork.MethodDefinitionRepository.Read.Where(Function(x) x.SHORT_DESC.Equals(lMethodDefinitionInSource.SHORT_DESC)).FirstOrDefault

                If lMethodDefinitionInTarget IsNot Nothing Then
                    lRefMethodTargetId = lMethodDefinitionInTarget.MT
                Else
                    Logger.Instance.InfoFormat("Referenced method definition with short description ""{0}"" of ""{1}"" was not found in target database", lMethodDefinitionInSource.SHORT_DESC, SourceSyncObjectDTO.GetIdentityInformation)
                    Throw New SynchronizationException("Referenced method definition with short description ""{0}"" of ""{1}"" was not found in target database", lMethodDefinitionInSource.SHORT_DESC, SourceSyncObjectDTO.GetIdentityInformation)
                End If
            Else
                Logger.Instance.InfoFormat("Referenced method definition with id ""{0}"" of ""{1}"" was not found in source database", aId, SourceSyncObjectDTO.GetIdentityInformation)
                Throw New SynchronizationException("Referenced method definition with id ""{0}"" of ""{1}"" was not found in source database", aId.ToString, SourceSyncObjectDTO.GetIdentityInformation)
            End If

            Return lRefMethodTargetId
        End Function

        ''' <summary>
        ''' Maps a source attribute definition id to the target id of the attribute with the same
        ''' SHORT_DESC, throwing SynchronizationException after logging when it is missing in either
        ''' database.
        ''' </summary>
        Private Function GetReferencedAttributeDefinitionIdFromTarget(aId As Decimal) As Decimal
            Dim lRefAttributeTargetId As Decimal = -1
            Dim lAttributeDefinitionInSource = SourceUnitOfWork.AttributeDefinitionRepository.Read.Where(Function(x) x.AU = aId).FirstOrDefault

            If lAttributeDefinitionInSource IsNot Nothing Then
                ' ReadLocal is searched first and Read only when that finds nothing, so a match
                ' held locally by the target unit of work takes precedence.
                Dim lAttributeDefinitionInTarget = TargetUnitOfWork.AttributeDefinitionRepository.ReadLocal.Where(Function(x) x.SHORT_DESC.Equals(lAttributeDefinitionInSource.SHORT_DESC)).FirstOrDefault

                If lAttributeDefinitionInTarget Is Nothing Then
                    lAttributeDefinitionInTarget = TargetUnitOfWork.AttributeDefinitionRepository.Read.Where(Function(x) x.SHORT_DESC.Equals(lAttributeDefinitionInSource.SHORT_DESC)).FirstOrDefault
                End If

                If lAttributeDefinitionInTarget IsNot Nothing Then
                    lRefAttributeTargetId = lAttributeDefinitionInTarget.AU
                Else
                    Logger.Instance.InfoFormat("Referenced attribute definition with short description ""{0}"" of ""{1}"" was not found in target database", lAttributeDefinitionInSource.SHORT_DESC, SourceSyncObjectDTO.GetIdentityInformation)
                    Throw New SynchronizationException("Referenced attribute definition with short description ""{0}"" of ""{1}"" was not found in target database", lAttributeDefinitionInSource.SHORT_DESC, SourceSyncObjectDTO.GetIdentityInformation)
                End If
            Else
                Logger.Instance.InfoFormat("Referenced attribute definition with id ""{0}"" of ""{1}"" was not found in source database", aId, SourceSyncObjectDTO.GetIdentityInformation)
                Throw New SynchronizationException("Referenced attribute definition with id ""{0}"" of ""{1}"" was not found in source database", aId.ToString, SourceSyncObjectDTO.GetIdentityInformation)
            End If

            Return lRefAttributeTargetId
        End Function

        ''' <summary>
        ''' Maps a source info field definition id to the target id of the info field with the same
        ''' SHORT_DESC, failing the same way as the method and attribute lookups.
        ''' </summary>
        Private Function GetReferencedInfoFieldDefinitionIdFromTarget(aId As Decimal) As Decimal
            Dim lRefInfoFieldTargetId As Decimal = -1
            Dim lInfoFieldDefinitionInSource = SourceUnitOfWork.InfoFieldDefinitionRepository.Read.Where(Function(x) x.IE = aId).FirstOrDefault

            If lInfoFieldDefinitionInSource IsNot Nothing Then
                Dim lInfoFieldDefinitionInTarget = TargetUnitOfWork.InfoFieldDefinitionRepository.Read.Where(Function(x) x.SHORT_DESC.Equals(lInfoFieldDefinitionInSource.SHORT_DESC)).FirstOrDefault

                If lInfoFieldDefinitionInTarget IsNot Nothing Then
                    lRefInfoFieldTargetId = lInfoFieldDefinitionInTarget.IE
                Else
                    Logger.Instance.InfoFormat("Referenced info field definition with short description ""{0}"" of ""{1}"" was not found in target database", lInfoFieldDefinitionInSource.SHORT_DESC, SourceSyncObjectDTO.GetIdentityInformation)
                    Throw New SynchronizationException("Referenced info field definition with short description ""{0}"" of ""{1}"" was not found in target database", lInfoFieldDefinitionInSource.SHORT_DESC, SourceSyncObjectDTO.GetIdentityInformation)
                End If
            Else
                Logger.Instance.InfoFormat("Referenced info field definition with id ""{0}"" of ""{1}"" was not found in source database", aId, SourceSyncObjectDTO.GetIdentityInformation)
                Throw New SynchronizationException("Referenced info field definition with id ""{0}"" of ""{1}"" was not found in source database", aId.ToString, SourceSyncObjectDTO.GetIdentityInformation)
            End If

            Return lRefInfoFieldTargetId
        End Function

        ''' <summary>
        ''' The source ids are remapped before comparing, so a reference that only differs by
        ''' database id does not count as a change. This can throw if a referenced definition is
        ''' missing.
        ''' </summary>
        Private Function CompareLyDetails(aSourceLyDetails As RndvLyDetails, aDestinationLyDetails As RndvLyDetails) As Boolean
            ' Nullable.Equals and Object.Equals treat two empty values as equal. For fields
            ' compared with =, a null operand makes the comparison Nothing, which ends up as False
            ' when returned as Boolean.
            Return GetColumnWithUpdatedReferenceId(aSourceLyDetails.COL_ID) = aDestinationLyDetails.COL_ID AndAlso
                GetColumnWithUpdatedReferenceId(aSourceLyDetails.COL_TP) = aDestinationLyDetails.COL_TP AndAlso
                aSourceLyDetails.COL_LEN = aDestinationLyDetails.COL_LEN AndAlso
                aSourceLyDetails.DISP_TITLE = aDestinationLyDetails.DISP_TITLE AndAlso
                Nullable.Equals(aSourceLyDetails.DISP_STYLE, aDestinationLyDetails.DISP_STYLE) AndAlso
                Nullable.Equals(Of DisplayType)(aSourceLyDetails.DSP_TP, aDestinationLyDetails.DSP_TP) AndAlso
                aSourceLyDetails.DISP_WIDTH = aDestinationLyDetails.DISP_WIDTH AndAlso
                aSourceLyDetails.DISP_FORMAT = aDestinationLyDetails.DISP_FORMAT AndAlso
                aSourceLyDetails.COL_ORDER = aDestinationLyDetails.COL_ORDER AndAlso
                aSourceLyDetails.COL_ASC = aDestinationLyDetails.COL_ASC AndAlso
                aSourceLyDetails.COL_ALIGNMENT_HEADER = aDestinationLyDetails.COL_ALIGNMENT_HEADER AndAlso
                aSourceLyDetails.COL_ALIGNMENT = aDestinationLyDetails.COL_ALIGNMENT AndAlso
                aSourceLyDetails.COL_HIDDEN = aDestinationLyDetails.COL_HIDDEN AndAlso
                aSourceLyDetails.COL_PROTECTED = aDestinationLyDetails.COL_PROTECTED AndAlso
                aSourceLyDetails.COL_FROZEN = aDestinationLyDetails.COL_FROZEN AndAlso
                aSourceLyDetails.COL_RESIZABLE = aDestinationLyDetails.COL_RESIZABLE AndAlso
                aSourceLyDetails.COL_FILTER = aDestinationLyDetails.COL_FILTER AndAlso
                Object.Equals(aSourceLyDetails.COL_AGGREGATE, aDestinationLyDetails.COL_AGGREGATE)
        End Function
    End Class
End Namespace
