' Supports the history feature with private helpers. Three of them turn a numeric id stored as
' text into a readable description from a lookup view. The rest fetch the detail rows of one
' history event: GetHistoryDetailsResult resolves the details table to an entity type, has
' GetSelectQuery build raw SQL filtered on the event and transaction sequences with each value
' quoted by FormatValue, and runs that SQL through the session's context.
Imports System.Data.Entity
Imports System.Data.SqlClient
Imports System.Text
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.History
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Extensions.ObjectExtensions
Imports RnD.Common.History
Imports RnD.Common.Model
Imports RnD.Messages.Interfaces
Imports RnD.Model.EF

Namespace History

#Region "history"

    Partial Public Class History : Inherits BusinessObject
        Implements IHistory

        ''' <summary>
        ''' Parses the text as a decimal id and returns the matching specification type's
        ''' DESCRIPTION. Empty input or an unknown id returns the input unchanged, and non-numeric
        ''' text makes Decimal.Parse throw.
        ''' </summary>
        Private Function GetSpecificationTypeDescription(aValue As String) As String
            If (Not String.IsNullOrEmpty(aValue)) Then

                Dim lStypeId As Decimal = Decimal.Parse(aValue)


                Dim lStype = Me.Session.Context.RndvStype.FirstOrDefault(Function(x) x.STYPE = lStypeId)

                If (lStype IsNot Nothing) Then
                    Return lStype.DESCRIPTION
                End If
            End If

            Return aValue
        End Function
        ''' <summary>
        ''' Same pattern against the frame view, and location below it: "12" with a matching row
        ''' yields its SHORT_DESC, while "" yields "".
        ''' </summary>
        Private Function GetFrameShortDescription(aValue As String) As String
            If (Not String.IsNullOrEmpty(aValue)) Then

                Dim lFrId As Decimal = Decimal.Parse(aValue)

                Dim lFrame = Me.Session.Context.RndvFr.FirstOrDefault(Function(x) x.FR = lFrId)

                If (lFrame IsNot Nothing) Then
                    Return lFrame.SHORT_DESC
                End If
            End If

            Return aValue
        End Function
        Private Function GetLocationShortDescription(aValue As String) As String
            If (Not String.IsNullOrEmpty(aValue)) Then

                Dim lLocationId As Decimal = Decimal.Parse(aValue)

                Dim lLocation = Me.Session.Context.RndvLo.FirstOrDefault(Function(x) x.LO = lLocationId)

                If (lLocation IsNot Nothing) Then
                    Return lLocation.SHORT_DESC
                End If
            End If

            Return aValue
        End Function
        ''' <summary>
        ''' For keys A=1 and B=2 with ordering on, skip 20 and take 10, this yields Select * FROM
        ''' [RndSuite].T WHERE A = '1'  And B = '2' ORDER BY LOGDATE DESC OFFSET 20 ROWS FETCH Next
        ''' 10 ROWS ONLY. An empty key list makes First throw.
        ''' </summary>
        Private Function GetSelectQuery(aPrimaryKeys As List(Of PrimaryKey), aHistoryTableName As String, Optional aSkip As Integer = -1, Optional aTake As Integer = -1, Optional aOrderByDateDesc As Boolean = False) As String
            Dim lSelectQuery As New StringBuilder()

            lSelectQuery.AppendFormat("Select * FROM [RndSuite].{0} WHERE ", aHistoryTableName)

            Dim lFirstPK As PrimaryKey = aPrimaryKeys.First

            lSelectQuery.AppendFormat("{0} = {1} ", lFirstPK.Name, FormatValue(lFirstPK.Value))

            ' Removing the first key stops the loop from repeating it, and it also shortens the
            ' caller's list.
            aPrimaryKeys.Remove(lFirstPK)

            For Each lPk As PrimaryKey In aPrimaryKeys
                'Add the next pk
                lSelectQuery.AppendFormat(" And {0} = {1}", lPk.Name, FormatValue(lPk.Value))
            Next

            If (aOrderByDateDesc) Then
                lSelectQuery.Append(" ORDER BY LOGDATE DESC")
            End If

            ' Paging is added only when a take count is given, and the default -1 returns every
            ' matching row.
            If (aTake <> -1) Then
                lSelectQuery.AppendFormat(" OFFSET {0} ROWS FETCH Next {1} ROWS ONLY", aSkip, aTake)
            End If

            Return lSelectQuery.ToString()
        End Function
        ''' <summary>
        ''' Quotes a value in invariant culture and doubles embedded quotes, so O'Brien becomes
        ''' 'O''Brien' and blank text becomes ''. The value must implement IConvertible.
        ''' </summary>
        Private Function FormatValue(aValue As Object) As String
            Dim lString As String = CType(aValue, IConvertible).ToString(System.Globalization.CultureInfo.InvariantCulture)

            If Not String.IsNullOrEmpty(lString.Trim) Then
                Return String.Concat("'", lString.Replace("'", "''"), "'")
            End If

            Return "''"
        End Function
        ''' <summary>
        ''' Returns Nothing when no BaseEntity type matches the details table name.
        ''' </summary>
        Private Function GetHistoryDetailsResult(lHistoryDto As HistoryDTO) As IEnumerable(Of IExtendedAuditEntity)
            Dim lEntityType = TypeHelpers.GetTypeByName(Of BaseEntity)(lHistoryDto.DetailsTable)

            If (lEntityType Is Nothing) Then
                Return Nothing
            End If

            Dim lPrimaryKeys As New List(Of PrimaryKey)

            lPrimaryKeys.Add(New PrimaryKey() With {.Name = HistoryKeys.EventSequence.GetDescription(), .Value = lHistoryDto.EvSeq})
            lPrimaryKeys.Add(New PrimaryKey() With {.Name = HistoryKeys.TransactionSequence.GetDescription(), .Value = lHistoryDto.TrSeq})

            Dim lQuery = GetSelectQuery(lPrimaryKeys, lEntityType.Name)

            ' Wait blocks until the untracked query finishes, which keeps the method synchronous.
            Dim lTask = Me.Session.Context.Set(lEntityType).SqlQuery(lQuery).AsNoTracking.ToListAsync

            lTask.Wait()

            ' Cast is lazy, so a row that is not an IExtendedAuditEntity throws only when the
            ' result is enumerated.
            Return lTask.Result.Cast(Of IExtendedAuditEntity)

        End Function

    End Class

#End Region

End Namespace
