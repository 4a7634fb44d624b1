' Loads and saves the column rows of a layout version through the session's entity context. Update
' renumbers the incoming rows first. It then compares them with the previous list and calls Save
' only when something differs. Save inserts, updates or deletes entity rows and stamps each one
' with a WHAT action value. Rows are matched to the old list and to the database by sequence, so
' renumbering must come before saving. A row whose ComputedIdSelector is "PHANTOM_COLUMN" only
' anchors the numbering and is skipped by Save.
Imports KellermanSoftware.CompareNetObjects
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Layout
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Model.EF
Imports RnD.PostSharp

Namespace Layout
    ''' <summary>
    ''' Friend methods here are called by other layout code that holds both the edited and the
    ''' original detail lists.
    ''' </summary>
    Public Class LayoutDetails
        Inherits BusinessObject
        Implements ILayoutDetails

        Friend Sub New(ByVal aSession As Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)

        End Sub


        ''' <summary>
        ''' Filters the layout-details view on layout id and version, orders by SEQ and maps each
        ''' row to a DTO. The result is an empty list when nothing matches.
        ''' </summary>
        Public Function GetLayoutDetails(ByVal aId As Decimal, ByVal aVersion As Decimal) As List(Of LayoutDetailDTO) Implements ILayoutDetails.GetLayoutDetails

            Return (From lLy In Session.Context.RndvLyDetails
                    Where lLy.LY = aId AndAlso lLy.VERSION = aVersion).OrderBy(Function(x) x.SEQ).Select(Common.CustomMapper.RndvLyDetails_Dto).ToList()
        End Function


        Friend Sub Update(ByVal aNewLayoutDetails As List(Of LayoutDetailDTO), ByVal aOldLayoutDetails As List(Of LayoutDetailDTO), ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?, ByVal aParentType As LayoutType)

            ' Renumbering changes the new DTOs in place, so the comparison below sees the final
            ' sequences.
            ResequenceLayout(aNewLayoutDetails, aParentType)
            ' The whole lists are compared. If they are equal, nothing is written and translations
            ' are not touched.
            Dim lComparisonResult = CompareObjectsUtils.GetObjectComparer().Compare(aNewLayoutDetails, aOldLayoutDetails)
            If lComparisonResult.Differences.Any() Then
                Save(aNewLayoutDetails, aOldLayoutDetails, aParentId, aParentVersion)
            End If
        End Sub


        Friend Sub ResequenceLayout(ByRef aLayoutDetails As List(Of LayoutDetailDTO), ByVal aLayoutType As LayoutType)
            'For layouts type of BP the new sequence is calculated by re-sequencing all the columns
            If aLayoutType = LayoutType.ParameterGroupList Then
                Dim lColumns = aLayoutDetails
                Dim lPhantomColumn As LayoutDetailDTO = lColumns.Where(Function(column) column.ComputedIdSelector = "PHANTOM_COLUMN").FirstOrDefault()

                If lPhantomColumn IsNot Nothing Then
                    ' Example: with five columns and the phantom at index 2, the sequences become
                    ' -2, -1, 0, 1, 2.
                    Dim lCurrentIndex As Integer = lColumns.IndexOf(lPhantomColumn)
                    For index = 0 To aLayoutDetails.Count - 1
                        Dim lLayoutDetail As LayoutDetailDTO = aLayoutDetails(index)
                        'All the columns that are before PHANTOM_COLUMN gets value -1*(Count of columns between the PHANTOM_COLUMN and the column), equally column that is found in that position has sequence = 0, and all the columns after it gets value count of columns between the PHANTOM_COLUMN and the column
                        If index < lCurrentIndex Then
                            lLayoutDetail.Sequence = -1 * (lCurrentIndex - index)
                        ElseIf index = lCurrentIndex Then
                            lLayoutDetail.Sequence = 0
                        ElseIf index > lCurrentIndex Then
                            lLayoutDetail.Sequence = index - lCurrentIndex
                        End If
                    Next
                Else
                    ' Without a phantom column, numbering falls back to the shared sequence
                    ' calculator, the same as for non-ParameterGroupList layouts.
                    SequenceCalculator.VerifyAndUpdateSequences(aLayoutDetails.AsEnumerable(), True)
                End If
            Else
                SequenceCalculator.VerifyAndUpdateSequences(aLayoutDetails.AsEnumerable(), True)
            End If
        End Sub

        ''' <summary>
        ''' Uses up the old list: each matched old row is removed, so afterwards it holds only
        ''' deleted rows. This is the same list object the caller passed to Update.
        ''' </summary>
        Private Sub Save(ByVal aNewLayoutDetails As ICollection(Of LayoutDetailDTO), ByVal aOldLayoutDetails As ICollection(Of LayoutDetailDTO), ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)
            For Each lNewLayoutDetail As LayoutDetailDTO In aNewLayoutDetails
                If lNewLayoutDetail.ComputedIdSelector = "PHANTOM_COLUMN" Then
                    Continue For
                End If

                ' An old row matches when layout, layout version and sequence are all equal.
                Dim lOldLayoutDetail As LayoutDetailDTO = aOldLayoutDetails.Where(Function(lyDetail) lyDetail.Layout = lNewLayoutDetail.Layout AndAlso lyDetail.LayoutVersion = lNewLayoutDetail.LayoutVersion AndAlso lyDetail.Sequence = lNewLayoutDetail.Sequence).FirstOrDefault()
                ' The database row is looked up under the parent key and the new sequence. Its
                ' presence alone decides between insert and update.
                Dim lItemFromDb = Session.Context.RndvLyDetails.FindFast(Session.Context, aParentId, aParentVersion, lNewLayoutDetail.Sequence)
                If lOldLayoutDetail IsNot Nothing Then
                    'Item exists
                    aOldLayoutDetails.Remove(lOldLayoutDetail)
                End If

                ' May throw a BusinessException. Rows already added or changed in the context
                ' earlier in this loop stay there.
                CheckSingleAuInLyDetail(lNewLayoutDetail.ColumnType, lNewLayoutDetail.DisplayType)

                AddOrUpdate(lNewLayoutDetail, lOldLayoutDetail, lItemFromDb, aParentId, aParentVersion)
                ' Translations are refreshed for every non-phantom new row, including rows that
                ' did not change.
                MultiLanguage.UpdateTranslations(lNewLayoutDetail)
            Next

            'Remaining in old list but not in the new one = Deleted items
            For Each lOldLayoutDetail As LayoutDetailDTO In aOldLayoutDetails
                If lOldLayoutDetail.ComputedIdSelector = "PHANTOM_COLUMN" Then
                    Continue For
                End If

                ' Deleted rows are looked up by their own layout, version and sequence. If no
                ' database row exists, nothing happens.
                Dim lItemFromDb = Session.Context.RndvLyDetails.FindFast(Session.Context, lOldLayoutDetail.Layout, lOldLayoutDetail.LayoutVersion, lOldLayoutDetail.Sequence)
                If lItemFromDb IsNot Nothing Then
                    Session.Context.RndvLyDetails.Remove(lItemFromDb)
                    ' The action marker is set on the entity after it is removed from the set.
                    lItemFromDb.WHAT = What.DELETE_001.ToString()
                End If
            Next
        End Sub

        ''' <summary>
        ''' Rejects a Table display for a column bound to an attribute whose value list is Single or
        ''' Multi and which does not allow new values.
        ''' </summary>
        Private Sub CheckSingleAuInLyDetail(aColumnType As String, aDisplayType As DisplayType)
            If aColumnType.StartsWith("AU_VTP") Then
                ' The attribute id is the second '@'-separated part, e.g. "AU_VTP@15" gives "15".
                ' It is parsed with the invariant culture.
                Dim lSplited As String() = aColumnType.Split("@"c)
                If Not (lSplited Is Nothing OrElse lSplited.Length <= 0) Then
                    Dim lAuId As Decimal = Convert.ToDecimal(lSplited.ElementAt(1), System.Globalization.CultureInfo.InvariantCulture)
                    ' The attribute's active version is resolved before the lookup, so the check
                    ' uses that version.
                    Dim lAuVersion As Decimal = VersionValidator.GetActiveVersion(Of RndvAu)(lAuId, -1)
                    Dim lDicAu As RndvAu = Session.Context.RndvAu.FindFast(Session.Context, lAuId, lAuVersion)
                    If lDicAu IsNot Nothing Then
                        If lDicAu.VALUE_LIST_TP = ValueListType.Single OrElse lDicAu.VALUE_LIST_TP = ValueListType.Multi Then
                            If lDicAu.NEW_VAL_ALLOWED = NullableBool.False AndAlso aDisplayType = DisplayType.Table Then
                                Throw New RnD.Common.Exceptions.BusinessException(String.Format(GetTranslatedException("SingleAttribute"), lDicAu.DESCRIPTION))
                            End If
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' A match in the old list does not decide the branch; only the database lookup does.
        ''' aOldLayoutDetail can be Nothing on the update path.
        ''' </summary>
        Private Sub AddOrUpdate(ByVal aNewLayoutDetail As LayoutDetailDTO, ByVal aOldLayoutDetail As LayoutDetailDTO, ByVal aItemFromDb As RndvLyDetails, ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)
            If aItemFromDb Is Nothing Then
                'Insert new
                AddLayoutDetail(aNewLayoutDetail, aParentId, aParentVersion)
            Else
                'Update existing
                UpdateLayoutDetail(aNewLayoutDetail, aOldLayoutDetail, aItemFromDb)
            End If
        End Sub
        Private Sub AddLayoutDetail(ByVal aLayoutDetail As LayoutDetailDTO, ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)
            Dim lNewItem As New RndvLyDetails()

            CustomMapper.Map(aLayoutDetail, lNewItem)
            ' The parent key overrides whatever layout and version were mapped from the DTO. The
            ' call throws InvalidOperationException if either nullable is empty.
            lNewItem.LY = aParentId.Value
            lNewItem.VERSION = aParentVersion.Value
            lNewItem.WHAT = What.INSERT_000.ToString()

            Session.Context.RndvLyDetails.AddFast(Session.Context, lNewItem)
        End Sub

        Private Sub UpdateLayoutDetail(ByVal aNewLayoutDetail As LayoutDetailDTO, ByVal aOldLayoutDetail As LayoutDetailDTO, ByVal aItemFromDb As RndvLyDetails)
            ' The entity is changed and marked UPDATE_002 only when this DTO differs from its old
            ' counterpart.
            Dim lComparisonResult2 = CompareObjectsUtils.GetObjectComparer(GetType(LayoutDetailDTO)).Compare(aNewLayoutDetail, aOldLayoutDetail)
            If lComparisonResult2.Differences.Any() Then
                CustomMapper.Map(aNewLayoutDetail, aItemFromDb)
                aItemFromDb.WHAT = What.UPDATE_002.ToString()
            End If
        End Sub
    End Class
End Namespace
