' Brings stored task key detail rows (RndvTkDetails plus their RndvTkDetailsSql companions) into
' line with an edited list of TaskKeyDTO, measured against the list as it was before editing.
' Update prepares both lists the same way, compares them deeply, and calls Save only when
' something differs. Save pairs each new DTO with an old one and adds or updates its database row,
' then deletes rows for old DTOs left unpaired. Every add, update or delete stamps WHAT and an
' audit description through SetWhatDescription. Preparation must run before comparing and
' matching, because it rewrites DefaultValue and ColumnID.
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports KellermanSoftware.CompareNetObjects
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.Model

Public Class TaskDefinitionDetails : Inherits Base.BusinessObject

    ''' <summary>Set by the constructor; audit text problems are logged here.</summary>
    Private Log As LorriVio.Logger.ILog

#Region "Constructors"
    ''' <summary>
    ''' Friend, so only code in this assembly creates it; the session passed to the base supplies
    ''' the Session context used by every method below.
    ''' </summary>
    Friend Sub New(ByVal aSession As Interfaces.ISession(Of RnDConnection))
        MyBase.New(aSession)
        Log = LorriVio.Logger.LogManager.GetLogger(GetType(TaskDefinitionDetails))
    End Sub
#End Region

#Region "UpdateInternal"

    Friend Sub Update(ByVal aNewTaskDefinitionDetails As List(Of TaskKeyDTO),
                       ByVal aOldTaskDefinitionDetails As List(Of TaskKeyDTO), ByVal aParentID As Decimal?, ByVal aParentVersion As Decimal?)
        Dim lTkDetailsComparer As CompareLogic = Utilities.CompareObjectsUtils.GetObjectComparer()
        ' Both lists are prepared so that equal content compares equal; preparing only one side
        ' would add ".MAIN" to just that side, making every such key differ and breaking the
        ' ColumnID matching in Save.
        SetDefaultValueFunctionsAndPrepareTaskKeys(aNewTaskDefinitionDetails)
        SetDefaultValueFunctionsAndPrepareTaskKeys(aOldTaskDefinitionDetails)
        If lTkDetailsComparer.Compare(aNewTaskDefinitionDetails, aOldTaskDefinitionDetails).Differences.Any Then
            Save(aNewTaskDefinitionDetails, aOldTaskDefinitionDetails, aParentID, aParentVersion)
        End If
    End Sub

#End Region

#Region "Utility methods"
    ''' <summary>
    ''' Changes the items in place and is not idempotent: a second pass over the same items appends
    ''' ".MAIN" again, so each list should go through once.
    ''' </summary>
    Friend Sub SetDefaultValueFunctionsAndPrepareTaskKeys(ByRef aTaskDefinitionDetails As List(Of TaskKeyDTO))
        For Each lTkDetail In aTaskDefinitionDetails
            ' A null or empty DefaultValueFunction leaves DefaultValue untouched; otherwise "X"
            ' becomes "{CF:X}".
            If Not String.IsNullOrEmpty(lTkDetail.DefaultValueFunction) Then
                lTkDetail.DefaultValue = "{" & "CF:" & lTkDetail.DefaultValueFunction & "}"
            End If

            Dim lEntityMetaData As RnD.Model.EF.MetaData.EntityMetaData = Common.ReflectionHelper.GetEntityMetaData(lTkDetail.ColumnType)
            If lEntityMetaData IsNot Nothing Then
                ' Plain And evaluates both operands. Example: with UseMultilanguage False and a
                ' ColumnType whose entity implements IHasAttributeEntity(Of RndvAu), ColumnID
                ' "NAME" becomes "NAME.MAIN".
                If Not lTkDetail.UseMultilanguage And GetType(RnD.Common.Interfaces.IHasAttributeEntity(Of RndvAu)).IsAssignableFrom(lEntityMetaData.Type) Then
                    lTkDetail.ColumnID = lTkDetail.ColumnID & ".MAIN"
                End If
            End If
        Next
    End Sub

    Private Sub Save(ByVal aNewTaskDefinitionDetails As List(Of TaskKeyDTO),
                      ByVal aOldTaskDefinitionDetails As List(Of TaskKeyDTO), ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)

        For Each lNewTaskDetail In aNewTaskDefinitionDetails
            ' Pairs by Task, Version, ColumnID and Sequence; FirstOrDefault takes the first of any
            ' duplicates and gives Nothing for a key the old list lacks.
            Dim lOldTaskDetail = aOldTaskDefinitionDetails.Where(Function(lOldTkDetail) lOldTkDetail.Task = lNewTaskDetail.Task AndAlso
                                                                            lOldTkDetail.Version = lNewTaskDetail.Version AndAlso
                                                                            lOldTkDetail.ColumnID = lNewTaskDetail.ColumnID AndAlso
                                                                            lOldTkDetail.Sequence = lNewTaskDetail.Sequence).FirstOrDefault

            ' The row is looked up under the given parent key, not the DTO's Task and Version, and
            ' whether it exists, not whether an old DTO matched, decides between add and update.
            Dim lItemFromDb = Session.Context.RndvTkDetails.FindFast(Session.Context, aParentId, aParentVersion, lNewTaskDetail.ColumnID, lNewTaskDetail.Sequence)
            If lOldTaskDetail IsNot Nothing Then
                ' Removing each matched DTO leaves in the old list only those with no new
                ' counterpart, which the next loop treats as deleted.
                aOldTaskDefinitionDetails.Remove(lOldTaskDetail)
            End If
            AddOrUpdate(lNewTaskDetail, lOldTaskDetail, lItemFromDb, aParentId, aParentVersion)
            MultiLanguage.UpdateTranslations(lNewTaskDetail)
        Next

        ' WHAT and its description are set before removal so the delete is recorded; the SQL child
        ' is removed before its parent row.
        For Each lDeletedItem In aOldTaskDefinitionDetails
            Dim lItemFromDb = Session.Context.RndvTkDetails.FindFast(Session.Context, aParentId, aParentVersion, lDeletedItem.ColumnID, lDeletedItem.Sequence)
            lItemFromDb.WHAT = What.DEL.ToString
            SetWhatDescription(lItemFromDb)
            If lItemFromDb.RndvTkDetailsSql IsNot Nothing Then
                Session.Context.RndvTkDetailsSql.RemoveFast(Session.Context, lItemFromDb.RndvTkDetailsSql)
            End If
            Session.Context.RndvTkDetails.RemoveFast(Session.Context, lItemFromDb)
            MultiLanguage.RemoveTranslations(lDeletedItem)
        Next
    End Sub

    Private Sub AddOrUpdate(ByVal aNewTaskDetail As TaskKeyDTO, ByVal aOldTaskDetail As TaskKeyDTO,
                            ByVal aItemFromDb As RndvTkDetails, ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)
        If aItemFromDb Is Nothing Then
            AddTaskDetail(aNewTaskDetail, aParentId, aParentVersion)
        Else
            UpdateTaskDetail(aNewTaskDetail, aOldTaskDetail, aItemFromDb)
        End If
    End Sub

    Private Sub UpdateTaskDetail(ByVal aNewTaskDetail As TaskKeyDTO,
                                 ByVal aOldTaskDetail As TaskKeyDTO, ByVal aItemFromDb As RndvTkDetails)
        ' A type-specific comparer; when the paired DTOs are equal the row is left as stored.
        Dim lTaskDetailComparer As CompareLogic = Utilities.CompareObjectsUtils.GetObjectComparer(GetType(TaskKeyDTO))
        If lTaskDetailComparer.Compare(aNewTaskDetail, aOldTaskDetail).Differences.Any() Then
            Dim lParentTk = aItemFromDb.TK
            Dim lParentVersion = aItemFromDb.VERSION
            Common.CustomMapper.Map(aNewTaskDetail, aItemFromDb)
            ' The row keeps the parent key it was found by, whatever TK or VERSION the DTO has.
            aItemFromDb.TK = lParentTk
            aItemFromDb.VERSION = lParentVersion
            ' Taken after mapping and before WHAT is set; the branches below either create a
            ' missing SQL row or refresh the existing one.
            Dim lRtskDetailsSqlFromDb = aItemFromDb.RndvTkDetailsSql
            aItemFromDb.WHAT = What.UPD.ToString
            SetWhatDescription(aItemFromDb)

            If lRtskDetailsSqlFromDb Is Nothing Then
                ' Built from the row after mapping, so it carries the row's current COL_ID, SEQ
                ' and restored parent key.
                Dim lNewTaskDetailsSql As RndvTkDetailsSql = GetRndvTkDetailsSql(aItemFromDb)
                lNewTaskDetailsSql.SQLTEXT = aNewTaskDetail.SqlStatement
                Session.Context.RndvTkDetailsSql.AddFast(Session.Context, lNewTaskDetailsSql)
                lNewTaskDetailsSql.WHAT = What.UPD.ToString
                lNewTaskDetailsSql.WHAT_DESCRIPTION = HistoryManager.GetWhatDescription(aItemFromDb, What.UPD.ToString, Nothing, Nothing)
            Else
                lRtskDetailsSqlFromDb.SQLTEXT = aNewTaskDetail.SqlStatement
                ' Only COL_ID is synced on an existing SQL row; its SEQ, TK and VERSION stay as
                ' stored.
                lRtskDetailsSqlFromDb.COL_ID = aNewTaskDetail.ColumnID
                lRtskDetailsSqlFromDb.WHAT = What.UPD.ToString
                lRtskDetailsSqlFromDb.WHAT_DESCRIPTION = HistoryManager.GetWhatDescription(aItemFromDb, What.UPD.ToString, Nothing, Nothing)
            End If
        End If
    End Sub

    Private Sub AddTaskDetail(ByVal aNewTaskDetail As TaskKeyDTO, ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)
        Dim lNewInsertedTaskDetails As New RndvTkDetails
        Common.CustomMapper.Map(aNewTaskDetail, lNewInsertedTaskDetails)
        ' The parent key must be supplied; the DTO's own Task and Version are overwritten here.
        lNewInsertedTaskDetails.TK = CDec(aParentId)
        lNewInsertedTaskDetails.VERSION = CDec(aParentVersion)
        Session.Context.RndvTkDetails.AddFast(Session.Context, lNewInsertedTaskDetails)

        ' Created after the parent key is set so GetRndvTkDetailsSql copies the final TK and
        ' VERSION.
        Dim lTaskDetailSql As RndvTkDetailsSql = GetRndvTkDetailsSql(lNewInsertedTaskDetails)
        lTaskDetailSql.SQLTEXT = aNewTaskDetail.SqlStatement
        ' Set before SetWhatDescription because that method reads aDbItem.WHAT.
        lNewInsertedTaskDetails.WHAT = What.IN.ToString
        SetWhatDescription(lNewInsertedTaskDetails)
        Session.Context.RndvTkDetailsSql.AddFast(Session.Context, lTaskDetailSql)
    End Sub

    Private Function GetRndvTkDetailsSql(ByVal lTaskDetail As RndvTkDetails) As RndvTkDetailsSql
        Return New RndvTkDetailsSql With {.COL_ID = lTaskDetail.COL_ID, .SEQ = lTaskDetail.SEQ,
                                           .TK = lTaskDetail.TK, .VERSION = lTaskDetail.VERSION}
    End Function

    Private Sub SetWhatDescription(ByVal aDbItem As Global.RnD.Model.EF.RndvTkDetails)
        Dim lColTypeDescription As String
        ' Contains is case-sensitive and the first matching branch wins; a non-numeric COL_ID
        ' skips every lookup branch and falls through to the resource text. Example: COL_TP
        ' containing "Au" with COL_ID "12" looks up the RndvAu row whose AU is 12.
        If aDbItem.COL_TP.Contains("Au") AndAlso IsNumeric(aDbItem.COL_ID) Then
            Dim lAu = Session.Context.RndvAu.FirstOrDefault(Function(x) x.AU = CDec(aDbItem.COL_ID))
            If lAu IsNot Nothing Then
                lColTypeDescription = lAu.SHORT_DESC
            End If
        ElseIf (aDbItem.COL_TP.Contains("Ii") OrElse aDbItem.COL_TP.Contains("Ie")) AndAlso IsNumeric(aDbItem.COL_ID) Then
            Dim lIi = Session.Context.RndvIe.FirstOrDefault(Function(x) x.IE = CDec(aDbItem.COL_ID))
            If lIi IsNot Nothing Then
                lColTypeDescription = lIi.SHORT_DESC
            End If
        ElseIf aDbItem.COL_TP.Contains("Lo") AndAlso IsNumeric(aDbItem.COL_ID) Then
            Dim lLoType = Session.Context.RndvLoType.FirstOrDefault(Function(x) x.LO_TYPE = CDec(aDbItem.COL_ID))
            If lLoType IsNot Nothing Then
                lColTypeDescription = lLoType.DESCRIPTION
            End If
        Else
            Try
                ' An unknown culture name throws here and is caught below; a key missing from the
                ' resource yields Nothing, so the If falls back to COL_ID.
                Dim lUserPrefferedCultureInfo = New Globalization.CultureInfo(Session.UserAppLanguagePref)
                lColTypeDescription = If(GetResource("AuditProperties").GetString(aDbItem.COL_ID.ToUpper, lUserPrefferedCultureInfo), aDbItem.COL_ID)
            Catch ex As Exception
                lColTypeDescription = aDbItem.COL_ID
                Log.Warn(String.Format("Audit property is not defined in the corresponding resource file!"), ex)
            End Try
        End If

        ' The column type and the resolved description are handed to SetAuditWhatDescription as
        ' named values for building the audit text.
        Dim lParams As New Dictionary(Of String, Object)
        lParams.Add("COL_TP", aDbItem.COL_TP)
        lParams.Add("COL_SHORT_DESC", lColTypeDescription)
        aDbItem.SetAuditWhatDescription(aDbItem.WHAT, Session, Nothing, lParams)
    End Sub

    Private ReadOnly Property HistoryManager As History.HistoryManager
        Get
            ' Created on first use and then reused for the life of this object, sharing the same
            ' Session.
            If mHistoryManager Is Nothing Then
                mHistoryManager = New History.HistoryManager(Session)
            End If
            Return mHistoryManager
        End Get
    End Property
#End Region

End Class
