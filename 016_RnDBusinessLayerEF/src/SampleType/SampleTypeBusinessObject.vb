' Two session-bound business objects look up parameter definition and parameter profile records by
' key through the session's context and turn them into DTOs. Each header-style method fetches one
' entity with FindFast and has CustomMapper copy it into a freshly created DTO. Each full method
' calls the matching GetHeader and converts that header DTO with AutoMapper's static Mapper, so it
' never queries the context itself. Both classes get their session through a Friend constructor
' and share nothing else.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces.SampleType
Imports RnD.BusinessLayer.EF.Common
Imports AutoMapper
Imports RnD.Common.AOP
Imports RnD.Model.EF.ExtensionMethods

Namespace SampleType

#Region " SampleTypeParameterDefinition "

Public Class SampleTypeParameterDefinition
    Inherits BusinessObject
    Implements ISampleTypeParameterDefinition

#Region " Constructors "

    ''' <summary>
    ''' Friend, so instances can only be created from inside this assembly; the session is handed to
    ''' BusinessObject, which exposes it as Session.
    ''' </summary>
    Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
        MyBase.new(aSession)
    End Sub

#End Region

#Region " GetHeader "

    <TraceAspect(42)>
    Friend Function GetHeader(ByVal aParameterDefinitionId As Decimal, ByVal aVersion As Decimal) As ParameterDefinitionHeaderDTO Implements ISampleTypeParameterDefinition.GetHeader
        ' The definition is located by the pair of id and version, passed to FindFast along with
        ' the context itself.
        Dim lRndvPr As RndvPr = Session.Context.RndvPr.FindFast(Session.Context, aParameterDefinitionId, aVersion)
        Dim result As New ParameterDefinitionHeaderDTO
        CustomMapper.Map(lRndvPr, result)
        Return result
    End Function

#End Region

#Region " GetFull "

    <TraceAspect(42)>
    Friend Function GetFull(ByVal aParameterDefinitionId As Decimal, ByVal aVersion As Decimal) As ParameterDefinitionFullDTO Implements ISampleTypeParameterDefinition.GetFull
        ' What the full DTO holds beyond the header depends on the AutoMapper configuration for
        ' this type pair, since only the header DTO is its source.
        Return Mapper.Map(Of ParameterDefinitionHeaderDTO, ParameterDefinitionFullDTO)(GetHeader(aParameterDefinitionId, aVersion))
    End Function

#End Region

#Region " Properties "

    ''' <summary>
    ''' Created lazily on first read and bound to the same session as this object.
    ''' </summary>
    Private ReadOnly Property MethodDefinition As SampleTypeMethodDefinitions
        Get
            If mMethodDefinition Is Nothing Then
                mMethodDefinition = New SampleTypeMethodDefinitions(Session)
            End If
            Return mMethodDefinition
        End Get
    End Property

    ''' <summary>
    ''' Stays Nothing until MethodDefinition is first read.
    ''' </summary>
    Private mMethodDefinition As SampleTypeMethodDefinitions

#End Region

End Class

#End Region

#Region " SampleTypeParameterProfile "

Public Class SampleTypeParameterProfile
    Inherits BusinessObject
    Implements ISampleTypeParameterProfile

#Region " Constructors "

    Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
        MyBase.new(aSession)
    End Sub

#End Region

#Region " GetFull "

    <TraceAspect(42)>
    Friend Function GetFull(ByVal aParameterProfileId As Decimal, ByVal aVersion As Decimal, ByVal aContext As Decimal, ByVal aContextKey1 As Decimal, ByVal aContextKey2 As Decimal, ByVal aContextKey3 As Decimal, ByVal aContextKey4 As Decimal, ByVal aContextKey5 As Decimal) As ParameterProfileFullDTO Implements ISampleTypeParameterProfile.GetFull
        ' The eight key values are passed to GetHeader unchanged and in the same order.
        Return Mapper.Map(Of ParameterProfileHeaderDTO, ParameterProfileFullDTO)(GetHeader(aParameterProfileId, aVersion, aContext, aContextKey1, aContextKey2, aContextKey3, aContextKey4, aContextKey5))
    End Function

#End Region

#Region " GetHeader "

    <TraceAspect(42)>
    Friend Function GetHeader(ByVal aParameterProfileId As Decimal, ByVal aVersion As Decimal, ByVal aContext As Decimal, ByVal aContextKey1 As Decimal, ByVal aContextKey2 As Decimal, ByVal aContextKey3 As Decimal, ByVal aContextKey4 As Decimal, ByVal aContextKey5 As Decimal) As ParameterProfileHeaderDTO Implements ISampleTypeParameterProfile.GetHeader
        ' A profile is identified by eight values: id, version, context and five context keys; all
        ' eight go to FindFast.
        Dim lRndvPp As RndvPp = Session.Context.RndvPp.FindFast(Session.Context, aParameterProfileId, aVersion, aContext, aContextKey1, aContextKey2, aContextKey3, aContextKey4, aContextKey5)
        Dim result As New ParameterProfileHeaderDTO
        CustomMapper.Map(lRndvPp, result)
        Return result
    End Function

#End Region

#Region " GetAssignableParameterProfile "

    <TraceAspect(42)>
    Friend Function GetAssignableParameterProfile(ByVal aParameterProfileId As Decimal, ByVal aVersion As Decimal, ByVal aContext As Decimal, ByVal aContextKey1 As Decimal, ByVal aContextKey2 As Decimal, ByVal aContextKey3 As Decimal, ByVal aContextKey4 As Decimal, ByVal aContextKey5 As Decimal) As MixedParameterGroupDTO Implements ISampleTypeParameterProfile.GetAssignableParameterProfile
        ' Same lookup as GetHeader, but the entity is mapped into a MixedParameterGroupDTO, so
        ' which fields are filled depends on CustomMapper's overload for that pair.
        Dim lRndvPp As RndvPp = Session.Context.RndvPp.FindFast(Session.Context, aParameterProfileId, aVersion, aContext, aContextKey1, aContextKey2, aContextKey3, aContextKey4, aContextKey5)
        Dim result As New MixedParameterGroupDTO
        CustomMapper.Map(lRndvPp, result)
        Return result
    End Function

#End Region

End Class

#End Region

End Namespace
