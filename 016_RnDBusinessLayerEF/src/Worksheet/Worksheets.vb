Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Common.DynamicQueryHelper
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Layout
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Worksheet
Imports RnD.Common.ExpressionFactoryHelper
Imports RnD.Model.EF

Namespace Worksheet
    ''' <summary>
    ''' The worksheets' task list and count (RndvWs), filtered, ordered and paged as the other task
    ''' lists are, and the active worksheets.
    ''' </summary>
    Public Class Worksheets
        Inherits SessionObject
        Implements IWorksheets

        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' A scanned element is compared with WS.
        ''' </summary>
        Friend Overloads Shared Function FindSingleElementByIdImplementation(ByVal aScannedElement As Decimal) As Expression(Of Func(Of RndvWs, Boolean))
            Return Function(x) x.WS = aScannedElement
        End Function

        Public Function GetHeaders(ByVal aTaskFilters As List(Of TaskFilterDTO), ByVal aLayoutFields As List(Of String), ByVal aOrderBy As String, ByVal aSkip As Integer, ByVal aTake As Integer, ByVal aScannedElements() As Decimal, Optional ByVal aFilterExpression As String = Nothing) As ODataWrapper(Of WorksheetFullDTO) Implements IWorksheets.GetHeaders
            ' The scanned values reach GetScanningExpression together with the WS comparison,
            ' wrapped as a FindSingleElementById delegate, so GetHeaders and GetCount build their
            ' scan filter from the same rule.
            Dim lScanningExpression = GetScanningExpression(aScannedElements, New FindSingleElementById(Of RndvWs, Decimal)(AddressOf FindSingleElementByIdImplementation))
            ' This runs before the query is built, on aLayoutFields, which is not otherwise passed
            ' on to DynamicQueryHelper.GetHeaders.
            LayoutHelpers.AdditionalMappingFields(aLayoutFields)
            ' The RndvWs_FullDto mapping is shared with GetCount and GetActiveWorksheets, so all
            ' three return rows in the WorksheetFullDTO shape.
            Return DynamicQueryHelper.GetHeaders(aTaskFilters, CustomMapper.RndvWs_FullDto, aOrderBy, aSkip, aTake, lScanningExpression, False, aFilterExpression)
        End Function

        ''' <summary>
        ''' Built from the same filters and expressions as GetHeaders, so the total matches the
        ''' rows it pages.
        ''' </summary>
        Public Function GetCount(aTaskFilters As List(Of TaskFilterDTO), ByVal aOrderBy As String, ByVal aScannedElements() As Decimal, Optional ByVal aFilterExpression As String = Nothing) As Integer Implements IWorksheets.GetCount
            Dim lScanningExpression = GetScanningExpression(aScannedElements, New FindSingleElementById(Of RndvWs, Decimal)(AddressOf FindSingleElementByIdImplementation))
            ' No skip or take is passed, so the count covers every matching row, not just one
            ' page.
            Return DynamicQueryHelper.GetCount(aTaskFilters, CustomMapper.RndvWs_FullDto, aOrderBy, lScanningExpression, aFilterExpression)
        End Function

        Public Function GetActiveWorksheets() As IQueryable(Of WorksheetFullDTO) Implements IWorksheets.GetActiveWorksheets
            ' Only rows whose ACTIVE equals NullableBool.True are kept. The result is an
            ' IQueryable, so the query runs against the session's context only when the caller
            ' enumerates it.
            Return Session.Context.RndvWs.Where(Function(x) x.ACTIVE = RnD.Common.Enums.NullableBool.True).Select(CustomMapper.RndvWs_FullDto)
        End Function

        Private ReadOnly Property DynamicQueryHelper As DynamicQueryHelper
            Get
                ' The helper is created on first use with the current Session and then reused for
                ' every later call on this instance.
                If mDynamicQuery Is Nothing Then mDynamicQuery = New DynamicQueryHelper(Session)
                Return mDynamicQuery
            End Get
        End Property
        ''' <summary>
        ''' This backing field stays Nothing until the DynamicQueryHelper property is first read.
        ''' </summary>
        Private mDynamicQuery As DynamicQueryHelper

    End Class
End Namespace
