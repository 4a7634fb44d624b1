' Serves chart data to the business layer through two session-bound classes. ChartDataPoints
' returns the data-point parameter rows of one chart as DTOs, sorted by X value only when the
' chart asks for it. Charts returns paged chart header lists and counts through a lazily created
' DynamicQueryHelper. GetHeaders and GetCount can both be narrowed to scanned chart ids, and both
' build that scan filter the same way so that a count agrees with the pages it describes.
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Attributes.Licenses
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Security

Namespace Chart
    Public Class ChartDataPoints
        Inherits BusinessObject
        Implements RnD.BusinessLayer.Interfaces.Chart.IChartDataPoints
#Region " Constructors "
        Friend Sub New(ByVal aSession As Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

#End Region

#Region " Interface Implementation "

        Public Overloads Function GetHeaders(ByVal aChartId As [Decimal]) As IEnumerable(Of ChartDataPointParameterDTO) Implements RnD.BusinessLayer.Interfaces.Chart.IChartDataPoints.GetHeaders
            ' The query stays deferred: nothing runs against the context until the caller
            ' enumerates the result, and each row is projected through the RndvChDpPa_FullDto
            ' mapping.
            Dim lDatapoints = Session.Context.RndvChDpPa.Where(Function(lChDp) lChDp.CH = aChartId).Select(Common.CustomMapper.RndvChDpPa_FullDto)

            ' If no chart with this id is found, ?. yields Nothing, and the comparison is not
            ' True, so the rows come back unsorted. Only NullableBool.True triggers sorting; any
            ' other flag value falls through.
            If Session.Context.RndvCh.FindFast(Session.Context, aChartId)?.SORT_BY_X = NullableBool.True Then
                Return From x In lDatapoints
                       Order By x.XValueS
            End If

            Return lDatapoints
        End Function

#End Region

    End Class

    Public Class Charts
        Inherits SessionObject
        Implements RnD.BusinessLayer.Interfaces.Chart.ICharts

#Region " Constructors "
        Friend Sub New(ByVal aSession As Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

#End Region

#Region " Interface Implementation "

        ''' <summary>
        ''' Builds an optional scan filter, runs the filtered, ordered and paged query, then lets
        ''' the helper reorder by scan when needed.
        ''' </summary>
        Friend Function GetHeaders(ByVal aTaskFilters As List(Of TaskFilterDTO),
                            ByVal aOrderBy As String, ByVal aSkip As Int32,
                            ByVal aTake As Int32, Optional aScannedElements As Decimal() = Nothing, Optional aFilterExpression As String = Nothing) As ODataWrapper(Of ChartFullDTO) Implements RnD.BusinessLayer.Interfaces.Chart.ICharts.GetHeaders
            Dim lScanFilterExpression As Linq.Expressions.Expression(Of Func(Of RndvCh, Boolean)) = Nothing

            ' A Nothing array means no scan filter at all. A non-null array, even an empty one, is
            ' always turned into an expression.
            If aScannedElements IsNot Nothing Then
                lScanFilterExpression = Common.DynamicQueryHelper.GetScanningExpression(Of RndvCh, Decimal)(aScannedElements, AddressOf FindSingleElementByIdImplementation)
            End If

            Dim lResult = DynamicQueryHelper.GetHeaders(Of RndvCh, ChartFullDTO)(aTaskFilters, Common.CustomMapper.RndvCh_FullDto, aOrderBy, aSkip, aTake, lScanFilterExpression, Nothing, aFilterExpression)

            ' Runs after the page is fetched and works on lResult itself, so the caller gets the
            ' adjusted wrapper.
            DynamicQueryHelper.OrderByBarcodeScanWhenNeeded(aOrderBy, aScannedElements, lResult)

            Return lResult
        End Function

        Friend Function GetCount(ByVal aTaskFilters As List(Of TaskFilterDTO), ByVal aOrderBy As String, Optional aScannedElements As Decimal() = Nothing, Optional aFilterExpression As String = Nothing) As Int32 Implements RnD.BusinessLayer.Interfaces.Chart.ICharts.GetCount
            Dim lScanFilterExpression As Linq.Expressions.Expression(Of Func(Of RndvCh, Boolean))

            ' Mirrors GetHeaders so the count is taken over the same scan-restricted set as the
            ' pages.
            If aScannedElements IsNot Nothing Then
                lScanFilterExpression = Common.DynamicQueryHelper.GetScanningExpression(Of RndvCh, Decimal)(aScannedElements, AddressOf FindSingleElementByIdImplementation)
            End If

            Return DynamicQueryHelper.GetCount(Of RndvCh, ChartFullDTO)(aTaskFilters, Common.CustomMapper.RndvCh_FullDto, aOrderBy, lScanFilterExpression, aFilterExpression)
        End Function

        ''' <summary>
        ''' Passed as the callback that turns one scanned value into a predicate. For example, a
        ''' scan of 42 becomes x.CH = 42, built as an expression tree so the query provider can
        ''' translate it.
        ''' </summary>
        Friend Shared Function FindSingleElementByIdImplementation(aScannedElement As Decimal) As Linq.Expressions.Expression(Of Func(Of RndvCh, Boolean))
            Return Function(x) x.CH = aScannedElement
        End Function

#End Region

#Region " CRUD methods "

#End Region

#Region " Export/Import related methods "

#End Region

#Region " Connection to other instances methods "

#End Region

#Region " Private properties "

        ''' <summary>
        ''' Created on first use with this instance's Session and then reused by both GetHeaders and
        ''' GetCount.
        ''' </summary>
        Private mDynamicQuery As Common.DynamicQueryHelper
        Private ReadOnly Property DynamicQueryHelper As Common.DynamicQueryHelper
            Get
                If mDynamicQuery Is Nothing Then
                    mDynamicQuery = New Common.DynamicQueryHelper(Session)
                End If

                Return mDynamicQuery
            End Get
        End Property

#End Region

    End Class

End Namespace
