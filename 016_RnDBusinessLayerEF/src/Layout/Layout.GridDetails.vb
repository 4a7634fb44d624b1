' Resolves layout rows from the RndvLy table and loads their detail rows as DTOs for single-level
' and BOM header grids. A layout is chosen by ID or short description plus layout type: the active
' row wins, otherwise the row with the highest VERSION. Detail rows are then read for that
' layout's LY and VERSION. Each detail list is materialized and passed through GetAdditionalData
' before it is returned.
Imports RnD.BusinessLayer.Interfaces.Layout
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Common.CustomMapper
Imports RnD.BusinessLayer.EF.Base
Imports RnD.Model.EF

Namespace Layout

    Partial Public Class Layout
        Inherits BusinessObject
        Implements ILayout


        Public Function GetBomHeaderLayoutDetailsBasedOnId(aId As Decimal) As System.Collections.Generic.List(Of BomHeaderLayoutDetailDTO) Implements ILayout.GetBomHeaderLayoutDetailsBasedOnId
            ' The header comes from GetActiveLayout, and its ID and ObjectVersion then select
            ' which BOM header detail rows are read.
            Dim lLayoutHeader = GetActiveLayout(aId)


            Return GetBomHeaderLayoutDetails(lLayoutHeader.ID.Value, lLayoutHeader.ObjectVersion.Value).ToList()

        End Function

#Region "Single Level Grid"


        Public Function GetLayoutDetailsByShortDescription(ByVal aShortDescription As String, ByVal aType As LayoutType) As System.Linq.IQueryable(Of RnD.BusinessLayer.Interfaces.Model.LayoutDetailDTO) Implements ILayout.GetLayoutDetailsByShortDescription


            ' The active row is preferred; the fallback takes the highest VERSION of any state, so
            ' inactive versions 1 and 3 give version 3.
            Dim lRndvLy = Session.Context.RndvLy.FirstOrDefault(Function(ix As RndvLy) ix.SHORT_DESC = aShortDescription AndAlso ix.LY_TP = aType AndAlso ix.ACTIVE = NullableBool.True)
            If lRndvLy Is Nothing Then
                lRndvLy = Session.Context.RndvLy.Where(Function(ix As RndvLy) ix.SHORT_DESC = aShortDescription AndAlso ix.LY_TP = aType).OrderByDescending(Function(x) x.VERSION).FirstOrDefault
                ' The message is formatted with the short description and the type.
                If lRndvLy Is Nothing Then Throw New BusinessException(String.Format(GetTranslatedException("LayoutWithTypeNotFound"), aShortDescription, aType))
            End If
            If Not lRndvLy Is Nothing Then
                ' The row's LY and VERSION are passed on, and ToList runs the query before it is
                ' wrapped, so callers get an in-memory queryable.
                Return GetLayoutDetails(lRndvLy.LY, lRndvLy.VERSION).ToList.AsQueryable
            Else
                Throw New BusinessException(String.Format(GetTranslatedException("LayoutWithTypeNotFound"), aShortDescription, aType))
            End If

        End Function


        Public Function GetLayoutDetails(ByVal aID As Decimal, ByVal aType As LayoutType) As System.Linq.IQueryable(Of LayoutDetailDTO) Implements ILayout.GetLayoutDetails
            ' The same rule as the short description lookup, keyed on the LY value instead.
            Dim lRndvLy = Session.Context.RndvLy.FirstOrDefault(Function(ix As RndvLy) ix.LY = aID AndAlso ix.LY_TP = aType AndAlso ix.ACTIVE = NullableBool.True)
            If lRndvLy Is Nothing Then
                lRndvLy = Session.Context.RndvLy.Where(Function(ix As RndvLy) ix.LY = aID AndAlso ix.LY_TP = aType).OrderByDescending(Function(x) x.VERSION).FirstOrDefault
                If lRndvLy Is Nothing Then Throw New BusinessException(GetTranslatedException("LayoutNotFound"))
            End If
            'BASIC BEGIN
            Dim lResult = (From lLY In Session.Context.RndvLyDetails
                           Where lLY.LY = lRndvLy.LY AndAlso lLY.VERSION = lRndvLy.VERSION).Select(RndvLyDetails_Dto).ToList
            'BASIC END

            Dim lResultList As IEnumerable(Of LayoutDetailDTO) = lResult.AsEnumerable
            ' GetAdditionalData receives the same list that is returned, so any changes it makes
            ' to the DTOs show in the result.
            GetAdditionalData(lResultList)
            Return lResult.AsQueryable

        End Function
#End Region

#Region "Multi Level Grid"


        Public Function GetBomHeaderLayoutDetails(aId As Decimal, aVersion As Decimal) As System.Collections.Generic.List(Of BomHeaderLayoutDetailDTO) Implements ILayout.GetBomHeaderLayoutDetails
            Dim lResult As List(Of BomHeaderLayoutDetailDTO)
            ' A version of -1 means the active layout for aId decides which rows are read.
            If aVersion = -1 Then
                lResult = GetBomHeaderLayoutDetailsBasedOnId(aId)
            Else
                ' Rows come back in SEQ order.
                lResult = (From lLy In Session.Context.RndvLyBomHeaderDetails
                           Where lLy.LY = aId AndAlso lLy.VERSION = aVersion).OrderBy(Function(x) x.SEQ).Select(RndvLyBomHeaderDetails_Dto).ToList
            End If
            Dim lResultList As IEnumerable(Of BomHeaderLayoutDetailDTO) = lResult.AsEnumerable
            GetAdditionalData(lResultList)
            Return lResult
        End Function


#End Region

    End Class

End Namespace
