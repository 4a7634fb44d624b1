' Reads and saves the rows of one worksheet type. GetFullRelations maps each stored row that names
' an ST or an SC into a DTO, adds the ST short description, SC value and fixed position, and sorts
' the result by row number. Update calls Save only when the new and old DTO lists differ. Save
' first deletes and commits rows that have neither ST nor SC. It then pairs each new row with an
' old one and adds or updates it through AddOrUpdate, and finally removes and audits old rows that
' no longer appear. Only the first step calls SaveChanges; the adds, updates and removals that
' follow stay pending in Session.Context.
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.RequestType
Imports RnD.BusinessLayer.Interfaces.WorksheetType
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Extensions
Imports RnD.Common.Interfaces
Imports RnD.Common.LogWriting
Imports RnD.Common.Validations.Security
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace WorksheetType

  <Log>
  Public Class WorksheetTypeRows
    Inherits BusinessObject
    Implements IWorksheetTypeRows

    Public Sub New(ByVal aSession As ISession(Of RnDConnection))
      MyBase.New(aSession)
    End Sub

    ''' <summary>
    ''' Reads rows for one WorksheetType
    ''' </summary>
    Friend Function GetFullRelations(ByVal aWorksheetTypeId As Decimal?, ByVal aWorksheetTypeVersion As Decimal?) As _
      IQueryable(Of WorksheetTypeRowFullDTO) Implements RnD.BusinessLayer.Interfaces.WorksheetType.IWorksheetTypeRows.GetFullRelations

      ' GetWorksheetType throws a BusinessException when no worksheet type matches the id and
      ' version.
      Dim lWorksheetType As RndvWt = GetWorksheetType(aWorksheetTypeId, aWorksheetTypeVersion)

      Dim lResult As New List(Of WorksheetTypeRowFullDTO)

      For Each lItem In lWorksheetType.RndvWtRows

        ' Rows with neither an ST nor an SC are skipped. Save deletes such rows, so they never
        ' appear in the result.
        If Not (IsNothing(lItem.ST) And IsNothing(lItem.SC)) Then

          Dim lFullItem As New WorksheetTypeRowFullDTO()

          ' CustomMapper copies the shared fields first; the lookups below then fill the
          ' display-only fields.
          CustomMapper.Map(lItem, lFullItem)

          If Not IsNothing(lItem.ST) Then

            Dim lSt As RndvSt
            ' An ST_VERSION of -1, which AddRow stores for R-rows, or none, which it stores for
            ' C-rows that also name an ST, means the row follows the active or default ST version.
            If lItem.ST_VERSION Is Nothing OrElse lItem.ST_VERSION = -1 Then
              Dim lVersion = VersionValidator.TryGetActiveOrDefaultVersion(Of RndvSt)(lItem.ST, -1, True).Version
              lSt = Session.Context.RndvSt.FindFast(Session.Context, lItem.ST, lVersion)
            Else
              lSt = Session.Context.RndvSt.FindFast(Session.Context, lItem.ST, lItem.ST_VERSION)
            End If
            lFullItem.ST_ShortDescription = lSt.SHORT_DESC
          End If

          If Not IsNothing(lItem.SC) Then
            Dim lSc = Session.Context.RndvSc.FindFast(Session.Context, lItem.SC)
            lFullItem.SC_Value = lSc.SC_VALUE
          End If

          ' Fixed_Position is taken from the entity found by the key WT, VERSION and ROWNR,
          ' replacing whatever CustomMapper copied.
          If Not IsNothing(lItem.FIXED_POSITION) Then
            Dim mItemFromDb As RndvWtRows = Session.Context.RndvWtRows.FindFast(Session.Context, lItem.WT, lItem.VERSION, lItem.ROWNR)
            lFullItem.Fixed_Position = mItemFromDb.FIXED_POSITION
          End If

          lResult.Add(lFullItem)

        End If
      Next

      ' The sort runs in memory. AsQueryable only wraps the list, so later LINQ on it does not
      ' reach the database.
      Return lResult.OrderBy(Function(aX As WorksheetTypeRowFullDTO) aX.RowNr).AsQueryable()

    End Function

    Friend Sub Update(ByVal aNewRows As List(Of WorksheetTypeRowFullDTO), ByVal aOldRows As List(Of WorksheetTypeRowFullDTO), ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)
      ' When the comparer finds no difference between the two lists, nothing is read or written.
      ' Otherwise Save removes matched entries from aOldRows, which changes the caller's list.
      If (CompareObjectsUtils.GetObjectComparer().Compare(aNewRows, aOldRows).Differences.Any()) Then
        Save(aNewRows, aOldRows, aParentId, aParentVersion)
      End If
    End Sub

    ''' <summary>
    ''' Reads WorksheetType with passed Id and Version
    ''' </summary>
    Private Function GetWorksheetType(ByVal aWorksheetTypeId As Decimal?, ByVal aRequestTypeVersion As Decimal?) As RndvWt
      Dim lWorksheetType = Session.Context.RndvWt.FindFast(Session.Context, aWorksheetTypeId, aRequestTypeVersion)
      If lWorksheetType Is Nothing Then
        Throw New BusinessException(GetTranslatedException("WorksheetTypeNotFound"))
      End If
      Return lWorksheetType
    End Function

    ''' <summary>
    ''' Saves passed rows
    ''' </summary>
    Private Sub Save(ByVal aNewRows As IEnumerable(Of WorksheetTypeRowFullDTO), ByVal aOldRows As ICollection(Of WorksheetTypeRowFullDTO), ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)
      'clear unused rows
      Dim lWorksheetType As RndvWt = GetWorksheetType(aParentId, aParentVersion)

      ' Rows are collected first and removed afterwards, so the navigation collection is not
      ' changed while it is being enumerated. The deletions are committed right away.
      Dim lUnusedRows = New List(Of RndvWtRows)
      For Each lItem In lWorksheetType.RndvWtRows
        If (IsNothing(lItem.ST) And IsNothing(lItem.SC)) Then
          lUnusedRows.Add(lItem)
        End If

      Next
      If lUnusedRows.Any() Then
        For Each lItem In lUnusedRows
          Session.Context.RndvWtRows.Remove(lItem)
        Next
        Session.Context.SaveChanges()
      End If

      'add/update items from list
      For Each lNewRow In aNewRows
        ' Rows pair up only when WT, Version and RowNr all match. For example, a new row 5/2/3
        ' pairs with an old row 5/2/3; if none exists, lOldRow is Nothing.
        Dim lOldRow = aOldRows.FirstOrDefault(Function(aX) aX.WT.Equals(lNewRow.WT) AndAlso aX.Version.Equals(lNewRow.Version) AndAlso aX.RowNr.Equals(lNewRow.RowNr))

        ' The lookup uses the parent id and version, not the DTO's own WT and Version. Whether a
        ' stored row exists under the parent decides between adding and updating.
        Dim mItemFromDb As RndvWtRows = Session.Context.RndvWtRows.FindFast(Session.Context, aParentId, aParentVersion, lNewRow.RowNr)
        If Not lOldRow Is Nothing Then
          ' Removing matched rows leaves aOldRows holding only rows missing from the new list, and
          ' the final loop deletes those.
          aOldRows.Remove(lOldRow)
        End If

        AddOrUpdate(lNewRow, lOldRow, mItemFromDb, aParentId, aParentVersion)

      Next

      ' Remove all unused rows
      For Each lOldRow In (From lRow In aOldRows
                           Let lItemFromDatabase = Session.Context.RndvWtRows.FindFast(Session.Context, aParentId,
                                                                                       aParentVersion, lRow.RowNr)
        Where Not lItemFromDatabase Is Nothing)
        ' Only leftover rows still found in the database are removed. The audit text is set on
        ' each one before its entity is removed.
        Dim lAudit As New Dictionary(Of String, Object)
        ' A row without an ST is handled as a C-row and audited with its SC value.
        If IsNothing(lOldRow.lItemFromDatabase.ST) Then
          'This is a C-row
          lOldRow.lItemFromDatabase.WHAT = What.Removed745.ToString()
          Dim lSc As RndvSc = Session.Context.RndvSc.FindFast(Session.Context, lOldRow.lItemFromDatabase.SC)
          lAudit.Add("SC_VALUE", lSc.SC_VALUE)
          lOldRow.lItemFromDatabase.SetAuditWhatDescription(lOldRow.lItemFromDatabase.WHAT, Session, Nothing, lAudit)
        Else
          'This is a R-row
          lOldRow.lItemFromDatabase.WHAT = What.Removed744.ToString()
          ' The ST version is resolved as the active or default one, not read from the row's
          ' ST_VERSION.
          Dim lWorksheetTypeStVersion = VersionValidator.TryGetActiveOrDefaultVersion(Of RndvSt)(lOldRow.lItemFromDatabase.ST, -1D, True).Version
          Dim lSt As RndvSt = Session.Context.RndvSt.FindFast(Session.Context, lOldRow.lItemFromDatabase.ST, lWorksheetTypeStVersion)
          lAudit.Add("ST_SHORT_DESC", lSt.SHORT_DESC)
          lOldRow.lItemFromDatabase.SetAuditWhatDescription(lOldRow.lItemFromDatabase.WHAT, Session, Nothing, lAudit)
        End If
        ' The removal is only staged; Save commits nothing after its first step.
        Session.Context.RndvWtRows.Remove(lOldRow.lItemFromDatabase)
      Next
    End Sub

    ''' <summary>
    ''' Adds new row or updates old row if it belongs to WorksheetType
    ''' </summary>
    Private Sub AddOrUpdate(ByVal aNewRow As WorksheetTypeRowFullDTO, ByVal aOldRow As WorksheetTypeRowFullDTO, ByVal aItemFromDb As RndvWtRows, ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)
      ' Existence in the database, not a matching old DTO, picks the branch, so UpdateRow can
      ' receive Nothing as aOldRow.
      If aItemFromDb Is Nothing Then
        AddRow(aNewRow, aParentId, aParentVersion)
      Else
        UpdateRow(aNewRow, aOldRow, aItemFromDb)
      End If
    End Sub

    ''' <summary>
    ''' Adds row
    ''' </summary>
    Private Sub AddRow(ByVal aNewRow As WorksheetTypeRowFullDTO, ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)
      ' SC_CREATE is False when an ST is set, True when only an SC is set, and Undefined when
      ' neither is set.
      Dim lNewItemFromDb As New RndvWtRows With {.WT = aParentId, .VERSION = aParentVersion, .ROWNR = aNewRow.RowNr, .FIXED_POSITION = aNewRow.Fixed_Position, .SC = aNewRow.SC, .SC_CREATE = If(Not IsNothing(aNewRow.ST), NullableBool.False, If(Not IsNothing(aNewRow.SC), NullableBool.True, NullableBool.Undefined)), .ST = aNewRow.ST
      }
      Dim lAuditParameters As New Dictionary(Of String, Object)
      ' The SC is checked first, so a row with both an ST and an SC becomes a C-row with
      ' ST_VERSION Nothing. GetFullRelations treats that as "follow the active ST version".
      If Not lNewItemFromDb.SC Is Nothing Then ' This is a C-row
        lNewItemFromDb.ST_VERSION = Nothing
        lNewItemFromDb.WHAT = What.Added746.ToString()
        lAuditParameters.Add("SC_VALUE", aNewRow.SC_Value)
      Else 'This is a R-row
        ' -1 marks an R-row that follows the active or default ST version, as GetFullRelations
        ' reads it.
        lNewItemFromDb.ST_VERSION = -1
        lNewItemFromDb.WHAT = What.Added748.ToString()
        lAuditParameters.Add("ST_SHORT_DESC", aNewRow.ST_ShortDescription)
      End If
      lNewItemFromDb.SetAuditWhatDescription(lNewItemFromDb.WHAT, Session, Nothing, lAuditParameters)
      ' AddFast stages the new entity in Session.Context without committing it.
      Session.Context.RndvWtRows.AddFast(Session.Context, lNewItemFromDb)
    End Sub

    ''' <summary>
    ''' Updates row if it has changes
    ''' </summary>
    Private Sub UpdateRow(ByVal aNewRow As WorksheetTypeRowFullDTO, ByVal aOldRow As WorksheetTypeRowFullDTO, ByVal aItemFromDb As RndvWtRows)
      ' Fields are copied onto the entity only when this type-specific comparison finds a
      ' difference. Otherwise the entity and its audit text stay as they were.
      If (CompareObjectsUtils.GetObjectComparer(GetType(WorksheetTypeRowFullDTO)).Compare(aNewRow, aOldRow).Differences.Any()) Then
        CustomMapper.Map(aNewRow, aItemFromDb)
        aItemFromDb.WHAT = What.Modified749.ToString()

        Dim lAuditParameters As New Dictionary(Of String, Object)
        ' The audit always records the ST short description, even for C-rows, where it may be
        ' empty.
        lAuditParameters.Add("ST_SHORT_DESC", aNewRow.ST_ShortDescription)
        aItemFromDb.SetAuditWhatDescription(aItemFromDb.WHAT, Session, Nothing, lAuditParameters)
      End If
    End Sub

  End Class

End Namespace
