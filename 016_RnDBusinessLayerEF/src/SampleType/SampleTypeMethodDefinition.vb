' Loads a method definition by id and version through the session's context and returns it as a
' header DTO, or as a full DTO mapped onward from that header.
Option Strict On

Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExceptionExtensions
Imports RnD.BusinessLayer.EF.Extensions
Imports RnD.BusinessLayer.EF.Interceptors.Logging
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.SampleType
Imports RnD.Common
Imports RnD.Common.Extensions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports AutoMapper


Namespace SampleType
	Public Class SampleTypeMethodDefinition
		Inherits BusinessObject
		Implements ISampleTypeMethodDefinition

		Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
			MyBase.New(aSession)
		End Sub

		<TraceMethodExecution>
		Public Function GetHeader(aMethodDefinitionId As String, aMethodDefinitionVersion As String) As MethodDefinitionHeaderDTO Implements ISampleTypeMethodDefinition.GetHeader
			Dim dto As MethodDefinitionHeaderDTO = Nothing

			Dim r As RndvMt = Session.Context.RndvMt.FindFast(Session.Context, aMethodDefinitionId, aMethodDefinitionVersion)
			' CustomMapper.Map fills the supplied DTO rather than returning one, so a fresh
			' instance is created first.
			dto = New MethodDefinitionHeaderDTO()
			CustomMapper.Map(r, dto)

			Return dto
		End Function

		<TraceMethodExecution>
		Public Function GetFull(aMethodDefinitionId As String, aMethodDefinitionVersion As String) As MethodDefinitionFullDTO Implements ISampleTypeMethodDefinition.GetFull
			' The full DTO is mapped from the header DTO, not from the entity, so it can hold only
			' what GetHeader copied, and each call makes one lookup.
			Return Mapper.Map(Of MethodDefinitionFullDTO)(GetHeader(aMethodDefinitionId, aMethodDefinitionVersion))
		End Function

	End Class
End Namespace
