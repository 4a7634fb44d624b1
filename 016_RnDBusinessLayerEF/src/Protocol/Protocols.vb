' Reads protocol records from the session's context and returns them as header or full DTOs.
' Filtered, ordered and paged header reads go through a lazily built DynamicQueryHelper bound to
' the same session. The two Friend methods query RndvPt directly, build their results in memory
' and return them as IQueryable. The full read fills each protocol's child collections through
' relation classes that share this session.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Protocol
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common.Logging
Imports System.Data.Entity
Imports LorriVio.Logger
Imports System.Web.Http.OData
Imports Ninject
Imports System.ComponentModel
Imports System.Linq.Expressions
Imports System.Linq.Dynamic
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.FormulaEvaluator
Imports RnD.Common.Extensions
Imports DistributedLock
Imports System.Transactions
Imports RnD.Model.EF
Imports RnD.Common.Enums
Imports RnD.Common

Namespace Protocol
    Public Class Protocols
        Inherits SessionObject
        Implements IProtocols

#Region "variables"

        ''' <summary>
        ''' Stays Nothing until the DynamicQueryHelper property first reads it.
        ''' </summary>
        Private mDynamicQuery As DynamicQueryHelper

#End Region

#Region "properties"

        Private ReadOnly Property DynamicQueryHelper As DynamicQueryHelper
            Get
                ' The helper is built on first use and then reused, so every paged read on this
                ' instance shares one helper tied to the construction session.
                If mDynamicQuery Is Nothing Then
                    mDynamicQuery = New DynamicQueryHelper(Session)
                End If
                Return mDynamicQuery
            End Get
        End Property

#End Region

#Region "gets"

        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)

        End Sub

        Public Function GetHeaders(ByVal aTaskFilters As List(Of TaskFilterDTO), ByVal aOrderBy As String, ByVal aSkip As Integer, ByVal aTake As Integer) As ODataWrapper(Of ProtocolFullDTO) Implements IProtocols.GetHeaders
            ' Filtering, ordering and paging are left to the helper, which reads RndvPt and shapes
            ' each row with CustomMapper.RndvPt_FullDto.
            Return DynamicQueryHelper.GetHeaders(Of RndvPt, ProtocolFullDTO)(aTaskFilters, CustomMapper.RndvPt_FullDto, aOrderBy, aSkip, aTake, Nothing, False, Nothing, Nothing)
        End Function

        Friend Function GetProtocolsHeader() As IQueryable(Of ProtocolHeaderDTO) Implements IProtocols.GetProtocolsHeader
            Dim lResult As New List(Of ProtocolHeaderDTO)

            ' Rows are sorted by short description, then version, so the versions of one protocol
            ' end up next to each other.
            Dim lUvpts = (From lUvpt In Session.Context.RndvPt Order By lUvpt.SHORT_DESC, lUvpt.VERSION).ToList

            For Each lUvpt In lUvpts
                Dim newDto As New ProtocolHeaderDTO
                CustomMapper.Map(lUvpt, newDto)
                lResult.Add(newDto)
            Next
            ' The list is already in memory, so any query composed on this IQueryable runs as LINQ
            ' to Objects and not against the database.
            Return lResult.AsQueryable
        End Function

        Friend Function GetProtocolsFull() As IQueryable(Of ProtocolFullDTO) Implements IProtocols.GetProtocolsFull
            Dim lResult As New List(Of ProtocolFullDTO)
            ' Only ID, version, description and status are projected here. ToList materializes the
            ' DTOs so the loop below can assign their child collections.
            Dim lUvrts = (From lUvrt In Session.Context.RndvPt Select New ProtocolFullDTO With {
                          .ID = lUvrt.PT,
                          .ObjectVersion = lUvrt.VERSION,
                          .Description = lUvrt.DESCRIPTION,
                          .Status = lUvrt.SS}).ToList

            For Each lUvrt In lUvrts
                ' Each child lookup is keyed by ID plus version, so two versions of one protocol
                ' get separate child sets.
                lUvrt.Attributes = (New ProtocolAttributes(Session)).GetHeaders(lUvrt.ID, lUvrt.ObjectVersion)
                lUvrt.AccessRights = (New ProtocolAccessRights(Session)).GetHeaders(lUvrt.ID, lUvrt.ObjectVersion)
                lUvrt.InfoProfiles = (New ProtocolInfoProfiles(Session)).GetFullRelations(lUvrt.ID, lUvrt.ObjectVersion)
                lUvrt.TimePoints = (New ProtocolTimePoints(Session)).GetFullRelations(lUvrt.ID, lUvrt.ObjectVersion)
                lUvrt.ConditionSets = (New ProtocolConditionSets(Session)).GetFullRelations(lUvrt.ID, lUvrt.ObjectVersion)
                lUvrt.ConditionSetConditions = (New ProtocolConditionSetCondition(Session)).GetFullRelations(lUvrt.ID, lUvrt.ObjectVersion)
                lUvrt.CellInfoProfiles = (New ProtocolCellInfoProfiles(Session)).GetFullRelations(lUvrt.ID, lUvrt.ObjectVersion)
                lUvrt.CellParameterProfiles = (New ProtocolCellParameterProfiles(Session)).GetFullRelations(lUvrt.ID, lUvrt.ObjectVersion)
                lUvrt.CellSampleTypes = (New ProtocolCellSampleTypes(Session)).GetFullRelations(lUvrt.ID, lUvrt.ObjectVersion)
                lResult.Add(lUvrt)
            Next

            Return lResult.AsQueryable
        End Function

#End Region

    End Class
End Namespace
