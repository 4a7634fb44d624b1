' Helper routines for a History business object that collects audit history for auditable
' entities. The entity kind is chosen by comparing the runtime type name, after
' ObjectContext.GetObjectType strips any Entity Framework proxy, with RequestRecord or RndvSpIc.
' The user and language lookups check the context's Local cache first and query the store only on
' a miss. They return Nothing when neither source finds a row. SetPrimaryKeys edits the caller's
' key list in place for RndvSpIc entities.
Imports RnD.BusinessLayer.Interfaces.History
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Model
Imports RnD.Model.EF
Imports RnD.Model.EF.Attributes
Imports System.Data.Entity.Core.Objects

Namespace History
  Partial Public Class History
    Inherits EF.Base.BusinessObject
    Implements IHistory

    ''' <summary>
    ''' Each related history table comes from the single HistoryTableAttribute on an entity type, so
    ''' Single throws if a type has none or several. Any other entity type gives an empty list.
    ''' </summary>
    Private Function GetRelatedHistoryEntityTables(ByVal aEntity As IAuditable) As IEnumerable(Of Type)
      Dim result As IEnumerable(Of Type)
      Dim relatedTables As New List(Of Type)

      ' Without GetObjectType, a proxy type's name would never equal RequestRecord.
      Dim projectEntity As Boolean = (ObjectContext.GetObjectType(aEntity.GetType()).Name = GetType(RequestRecord).Name)
      If projectEntity Then
        relatedTables.Add(GetType(RndvFmMat).GetCustomAttributes.OfType(Of HistoryTableAttribute).Single.TableType)
        relatedTables.Add(GetType(RndvFmPs).GetCustomAttributes.OfType(Of HistoryTableAttribute).Single.TableType)
        relatedTables.Add(GetType(RndvFmMatAu).GetCustomAttributes.OfType(Of HistoryTableAttribute).Single.TableType)
        relatedTables.Add(GetType(RndvFmMatPrice).GetCustomAttributes.OfType(Of HistoryTableAttribute).Single.TableType)
        relatedTables.Add(GetType(RndvFmComp).GetCustomAttributes.OfType(Of HistoryTableAttribute).Single.TableType)
        relatedTables.Add(GetType(RndvFmCPs).GetCustomAttributes.OfType(Of HistoryTableAttribute).Single.TableType)
        relatedTables.Add(GetType(RndvFmFavorite).GetCustomAttributes.OfType(Of HistoryTableAttribute).Single.TableType)
        relatedTables.Add(GetType(RndvFmLyDetails).GetCustomAttributes.OfType(Of HistoryTableAttribute).Single.TableType)
      Else
        Dim spIcEntity As Boolean = (ObjectContext.GetObjectType(aEntity.GetType()).Name = GetType(RndvSpIc).Name)
        If spIcEntity Then
          relatedTables.Add(GetType(RndvSpIc).GetCustomAttributes.OfType(Of HistoryTableAttribute).Single.TableType)
          relatedTables.Add(GetType(RndvBomHeader).GetCustomAttributes.OfType(Of HistoryTableAttribute).Single.TableType)
          relatedTables.Add(GetType(RndvBomItem).GetCustomAttributes.OfType(Of HistoryTableAttribute).Single.TableType)
        End If
      End If

      result = relatedTables
      Return result
    End Function

    Private Function GetWindowsUser(ByVal aUserId As Decimal) As String

      ' Local holds only entities the context already tracks, so this step makes no database round
      ' trip.
      Dim query = From u In Me.Session.Context.RndvUs.Local Where u.US = aUserId
      Dim result As RndvUs = query.SingleOrDefault()

      If result Is Nothing Then
        ' The store query also requires ACTIVE, which the Local lookup does not, so an inactive
        ' user already loaded is still returned.
        result = Me.Session.Context.RndvUs.SingleOrDefault(Function(x) x.US = aUserId AndAlso x.ACTIVE = NullableBool.True)
      End If

      If Not result Is Nothing Then

        Return result.USERNAME

      Else

        Return Nothing

      End If

    End Function

    Private Function GetLanguage(ByVal aLanguageId As Nullable(Of Decimal)) As String

      Dim query = From u In Me.Session.Context.RndvLang.Local Where u.LANGUAGE = aLanguageId
      Dim result As RndvLang = query.SingleOrDefault()

      If result Is Nothing Then
        ' SingleOrDefault throws if more than one language row matches the id.
        result = Me.Session.Context.RndvLang.SingleOrDefault(Function(x) x.LANGUAGE = aLanguageId)
      End If

      If Not result Is Nothing Then

        Return result.DESCRIPTION

      Else

        Return Nothing

      End If

    End Function

    Private Sub SetPrimaryKeys(ByVal aEntity As IAuditable, ByRef aPrimaryKeys As List(Of PrimaryKey))

      If ObjectContext.GetObjectType(aEntity.GetType()).Name = GetType(RndvSpIc).Name Then
        ' For an RndvSpIc entity, the key named "IC" is dropped. If no such key exists, pkEntity
        ' is Nothing and Remove leaves the list unchanged.
        Dim pkEntity As PrimaryKey = aPrimaryKeys.FirstOrDefault(Function(x) x.Name = "IC")
        aPrimaryKeys.Remove(pkEntity)
      End If

    End Sub

  End Class

End Namespace
