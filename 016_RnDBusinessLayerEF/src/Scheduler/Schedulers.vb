Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Common.DynamicQueryHelper
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Layout
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Scheduler
Imports RnD.Common.ExpressionFactoryHelper
Imports RnD.Model.EF

Namespace Scheduler
    ''' <summary>
    ''' The task list of schedulers (RndvSch), filtered, ordered and paged as the scheduler
    ''' templates' list is.
    ''' </summary>
    Public Class Schedulers
        Inherits SessionObject
        Implements ISchedulers

        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' A scanned element is compared with SCH.
        ''' </summary>
        Friend Overloads Shared Function FindSingleElementByIdImplementation(ByVal aScannedElement As Decimal) As Expression(Of Func(Of RndvSch, Boolean))
            Return Function(x) x.SCH = aScannedElement
        End Function

        ''' <summary>
        ''' Schedulers carry no UNIQUE_ID, the column the other task lists filter workspaces on, so
        ''' workspaceIds narrows nothing here.
        ''' </summary>
        Public Function GetHeaders(ByVal aTaskFilters As List(Of TaskFilterDTO), ByVal aLayoutFields As List(Of String), ByVal aOrderBy As String, ByVal aSkip As Integer, ByVal aTake As Integer, ByVal aScannedElements() As Decimal, Optional workspaceIds As List(Of Decimal) = Nothing, Optional aFilterExpression As String = Nothing) As ODataWrapper(Of SchedulerFullDTO) Implements ISchedulers.GetHeaders
            Dim lScanningExpression = GetScanningExpression(aScannedElements, New FindSingleElementById(Of RndvSch, Decimal)(AddressOf FindSingleElementByIdImplementation))
            LayoutHelpers.AdditionalMappingFields(aLayoutFields)
            Return DynamicQueryHelper.GetHeaders(aTaskFilters, CustomMapper.RndvSch_FullDto, aOrderBy, aSkip, aTake, lScanningExpression, False, aFilterExpression)
        End Function

        ''' <summary>
        ''' Built from the same filters and expressions as GetHeaders, so the total matches the
        ''' rows it pages.
        ''' </summary>
        Public Function GetCount(ByVal aTaskFilters As List(Of TaskFilterDTO), ByVal aOrderBy As String, aScannedElements() As Decimal, Optional aFilterExpression As String = Nothing) As Integer Implements ISchedulers.GetCount
            Dim lScanningExpression = GetScanningExpression(aScannedElements, New FindSingleElementById(Of RndvSch, Decimal)(AddressOf FindSingleElementByIdImplementation))
            Return DynamicQueryHelper.GetCount(aTaskFilters, CustomMapper.RndvSch_FullDto, aOrderBy, lScanningExpression, aFilterExpression)
        End Function

        Private ReadOnly Property DynamicQueryHelper As DynamicQueryHelper
            Get
                If mDynamicQuery Is Nothing Then mDynamicQuery = New DynamicQueryHelper(Session)
                Return mDynamicQuery
            End Get
        End Property
        Private mDynamicQuery As DynamicQueryHelper

    End Class
End Namespace
