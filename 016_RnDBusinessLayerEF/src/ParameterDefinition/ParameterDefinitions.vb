' Reads active parameter definitions from the session's context and maps them to DTOs. Headers
' come back as a deferred database query, while full records are loaded into memory and each gets
' its attribute headers attached.
Imports RnD.BusinessLayer.Interfaces
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.EF.Base
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Common
Imports RnD.Model.EF

Namespace ParameterDefinition
    Public Class ParameterDefinitions : Inherits BusinessObject
        Implements IParameterDefinitions

        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Friend Function GetFull() As IQueryable(Of ParameterDefinitionFullDTO) Implements IParameterDefinitions.GetFull
            ' ToList runs the query now so each DTO can be changed in the loop; the AsQueryable
            ' result then queries this in-memory list.
            Dim result = (From lUvpr In Session.Context.RndvPr
                          Where lUvpr.ACTIVE = NullableBool.True
                          Select lUvpr).Select(CustomMapper.RndvPr_FullDto).ToList

            For Each lRecord In result
                ' Runs a separate attribute lookup for each record, keyed by ID and ObjectVersion.
                lRecord.Attributes = (New ParameterDefinitionAttributes(Session)).GetHeaders(lRecord.ID.Value, lRecord.ObjectVersion.Value)
            Next
            Return result.AsQueryable
        End Function

        Friend Function GetHeaders() As IQueryable(Of ParameterDefinitionHeaderDTO) Implements IParameterDefinitions.GetHeaders
            ' Not run until the caller enumerates it.
            Return (From lUvpr In Session.Context.RndvPr
                    Where lUvpr.ACTIVE = NullableBool.True
                    Select lUvpr).Select(CustomMapper.RndvPr_Dto)

        End Function


    End Class

End Namespace
