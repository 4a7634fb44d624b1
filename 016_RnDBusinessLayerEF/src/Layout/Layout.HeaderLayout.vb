' Reads layout definitions and their detail rows from the Entity Framework context to build detail
' lists and header column lists. Layout details come either from GetLayoutDetailsBasedOnId when
' the version is -1 or from a query for one version; both results then pass through
' GetAdditionalData. Header columns come from each detail's COL_TP, split on '@'. One header
' overload picks the active layout of a type, falling back to its highest version. The other
' resolves the layout from the task's active record and a preference description.
Imports System.Data.Entity
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports BO = RnD.BusinessLayer.EF.Base
Imports EF = RnD.Model.EF

Namespace Layout
    Partial Public Class Layout
        Inherits BO.BusinessObject
        Implements BusinessLayer.Interfaces.Layout.ILayout

        ''' <summary>
        ''' Returns the selected Layout Details
        ''' </summary>
        Public Function GetLayoutDetails(aId As Decimal,
                                         aVersion As Decimal) As List(Of BusinessLayer.Interfaces.Model.LayoutDetailDTO) Implements BusinessLayer.Interfaces.Layout.ILayout.GetLayoutDetails

            ' Both branches fill this list, so the caller always gets it after GetAdditionalData
            ' has run.
            Dim lLayoutDetailsList As List(Of BusinessLayer.Interfaces.Model.LayoutDetailDTO)

            'Get the list of records from the table
            If aVersion = -1 Then
                ' A version of -1 means no specific version was chosen, so the lookup is by layout
                ' id only.
                lLayoutDetailsList = GetLayoutDetailsBasedOnId(aId)
            Else
                ' Details are ordered by SEQ before mapping to DTOs, so list order follows the
                ' stored sequence.
                Dim lSortedlayout = (From lLy In Session.Context.RndvLyDetails
                                     Where lLy.LY = aId AndAlso lLy.VERSION = aVersion) _
                                        .OrderBy(Function(x) x.SEQ) _
                                        .Select(Common.CustomMapper.RndvLyDetails_Dto).ToList
                lLayoutDetailsList = lSortedlayout
            End If
            GetAdditionalData(lLayoutDetailsList.AsEnumerable)
            Return lLayoutDetailsList
        End Function


        ''' <summary>
        ''' This returns the column names to be displayed in Header
        ''' </summary>
        ''' <param name="aLayoutType">Layout Type</param>
        ''' <returns>List of String</returns>
        Public Function GetHeaderLayout(aLayoutType As LayoutType, aLayout As Decimal) As List(Of String) Implements BusinessLayer.Interfaces.Layout.ILayout.GetHeaderLayout

            'Get aLy object
            Dim lLy As RndvLy = Session.Context.RndvLy _
                .FirstOrDefault(Function(ix) ix.LY = aLayout AndAlso ix.LY_TP = aLayoutType AndAlso ix.ACTIVE = NullableBool.True)

            ' With no active layout of this id and type, any version is accepted and the highest
            ' VERSION wins.
            If lLy Is Nothing Then

                lLy = (From ix In Session.Context.RndvLy Where ix.LY = aLayout AndAlso ix.LY_TP = aLayoutType) _
                    .OrderByDescending(Function(x) x.VERSION).FirstOrDefault
                If lLy Is Nothing Then
                    ' The lookup ends here only when no layout with this id and type exists at
                    ' all.
                    Throw New Global.RnD.Common.Exceptions.BusinessException(GetTranslatedException("LayoutNotFound"))
                End If
            End If

            'Get the  column for each Layout Details
            Return (From lY In Session.Context.RndvLyDetails Where lY.LY = lLy.LY AndAlso lY.VERSION = lLy.VERSION).ToList _
                    .Select(Function(lY) lY.COL_TP.Split("@"c)(1)).ToList
        End Function


        ''' <summary>
        ''' This returns the column names to be displayed in Header
        ''' </summary>
        ''' <param name="aTask">Task Model</param>
        ''' <returns>List of String</returns>
        Public Function GetHeaderLayout(aTask As BusinessLayer.Interfaces.ITaskDetails, aLayoutPreference As Preferences) As List(Of Tuple(Of String, String, String)) Implements BusinessLayer.Interfaces.Layout.ILayout.GetHeaderLayout

            ' Stays empty when the task or its active layout is not found.
            Dim lTuple As New List(Of Tuple(Of String, String, String))

            'Get the layout Id
            Dim lsht = Session.Context.RndvTk.FirstOrDefault(Function(tk) tk.TK = CDec(aTask.Task) AndAlso tk.TK_TP = aTask.TaskType AndAlso tk.ACTIVE = NullableBool.True)
            If lsht IsNot Nothing Then
                ' The layout id depends on the task type, the active task's SHORT_DESC and the
                ' preference's description.
                Dim lLayoutId As Decimal = Layout.GetLayoutIdForTaskType(aTask.TaskType, lsht.SHORT_DESC, aLayoutPreference.GetDescription)
                'Get Ly object
                Dim lLy As RndvLy = Session.Context.RndvLy.SingleOrDefault(Function(x) x.LY = lLayoutId AndAlso x.ACTIVE = NullableBool.True)
                If lLy IsNot Nothing Then
                    ' These details are read in navigation order, not sorted by SEQ as in
                    ' GetLayoutDetails.
                    For Each lLyDet In lLy.RndvLyDetails
                        ' COL_TP must contain '@'; for example "A@B" yields the tuple ("A", "B",
                        ' DISP_TITLE).
                        Dim lspt As String() = lLyDet.COL_TP.Split("@"c)
                        lTuple.Add(New Tuple(Of String, String, String)(lspt(0), lspt(1), lLyDet.DISP_TITLE))
                    Next
                End If
            End If

            Return lTuple
        End Function

    End Class


End Namespace
