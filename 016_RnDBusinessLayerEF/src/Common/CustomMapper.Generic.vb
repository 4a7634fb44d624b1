Imports System.Reflection
Imports RnD.Common
Imports RnD.Common.Interfaces

Namespace Common

    Partial Public Class CustomMapper

        ''' <summary>
        ''' Map for callers that hold the source or the target under a type parameter: the Map
        ''' overload for the two objects' run-time types does the work (a Nothing target stands for
        ''' a new TTarget). With no such overload it throws NotSupportedException.
        ''' </summary>
        Public Shared Function Map(Of TSource, TTarget)(aSource As TSource, aTarget As TTarget) As TTarget
            Dim lTargetType As Type = If(aTarget Is Nothing, GetType(TTarget), aTarget.GetType())
            Dim lMap As MethodInfo = FindMap(aSource.GetType(), Function(aType) aType.IsAssignableFrom(lTargetType))
            If lMap Is Nothing Then
                Throw New NotSupportedException(String.Format("CustomMapper has no Map from {0} to {1}.", aSource.GetType().Name, lTargetType.Name))
            End If
            Return DirectCast(lMap.Invoke(Nothing, New Object() {aSource, aTarget}), TTarget)
        End Function

        ''' <summary>
        ''' Maps each item of the source list into a new TTarget added to the target list, which is
        ''' returned.
        ''' </summary>
        Public Shared Function Map(Of TSource, TTarget)(aSource As List(Of TSource), aTarget As List(Of TTarget)) As List(Of TTarget)
            For Each lItem As TSource In aSource
                aTarget.Add(Map(lItem, CType(Nothing, TTarget)))
            Next
            Return aTarget
        End Function

        ''' <summary>
        ''' A new entity filled from the DTO by the one Map overload that takes the DTO's type to an
        ''' entity class; Nothing when there is none, or more than one.
        ''' </summary>
        Public Shared Function MapDto(aDto As IBaseDTO) As IEntity
            Dim lMap As MethodInfo = FindMap(aDto.GetType(), Function(aType) GetType(IEntity).IsAssignableFrom(aType) AndAlso Not aType.IsAbstract AndAlso Not aType.IsInterface)
            If lMap Is Nothing Then
                Return Nothing
            End If
            Return DirectCast(lMap.Invoke(Nothing, New Object() {aDto, Nothing}), IEntity)
        End Function

        ''' <summary>
        ''' A spec set DTO stands for a row of the spec set table its Type names: A, B or C
        ''' (compared ordinally); any other Type gives Nothing.
        ''' </summary>
        Public Shared Function MapDto(aDto As Global.RnD.BusinessLayer.Interfaces.Model.SpecSetDTO) As IEntity
            Select Case aDto.Type
                Case "A"
                    Return Map(aDto, CType(Nothing, Global.RnD.Model.EF.RndvScPaSpa))
                Case "B"
                    Return Map(aDto, CType(Nothing, Global.RnD.Model.EF.RndvScPaSpb))
                Case "C"
                    Return Map(aDto, CType(Nothing, Global.RnD.Model.EF.RndvScPaSpc))
                Case Else
                    Return Nothing
            End Select
        End Function

        ''' <summary>
        ''' A history row read as a raw record (the merged history queries) maps as an audit entity
        ''' does, column by column; a DBNull column leaves the property at its default.
        ''' </summary>
        Public Shared Function Map(aSource As Global.System.Data.Common.DbDataRecord, aTarget As Global.RnD.BusinessLayer.Interfaces.Model.HistoryDTO) As Global.RnD.BusinessLayer.Interfaces.Model.HistoryDTO
            If aTarget Is Nothing Then aTarget = New Global.RnD.BusinessLayer.Interfaces.Model.HistoryDTO()
            aTarget.Who = Convert.ToDecimal(ColumnValue(aSource, "WHO"), Globalization.CultureInfo.InvariantCulture)
            aTarget.WhoDescription = CStr(ColumnValue(aSource, "WHO_DESCRIPTION"))
            aTarget.What = CStr(ColumnValue(aSource, "WHAT"))
            aTarget.WhatDescription = CStr(ColumnValue(aSource, "WHAT_DESCRIPTION"))
            If ColumnValue(aSource, "LOGDATE") IsNot Nothing Then
                aTarget.LogDate = CType(ColumnValue(aSource, "LOGDATE"), DateTimeOffset)
            End If
            aTarget.Why = CStr(ColumnValue(aSource, "WHY"))
            If ColumnValue(aSource, "LANG_ID") IsNot Nothing Then
                aTarget.LanguageId = Convert.ToDecimal(ColumnValue(aSource, "LANG_ID"), Globalization.CultureInfo.InvariantCulture)
            End If
            Return aTarget
        End Function

        Private Shared Function ColumnValue(aRecord As Global.System.Data.Common.DbDataRecord, aColumn As String) As Object
            Dim lValue As Object = aRecord(aColumn)
            Return If(DBNull.Value.Equals(lValue), Nothing, lValue)
        End Function

        ''' <summary>
        ''' The most specific two-parameter Map overload whose source parameter takes aSourceType
        ''' and whose target parameter type passes aTargetFits; Nothing when none is, or when two
        ''' fit and neither is more specific.
        ''' </summary>
        Private Shared Function FindMap(aSourceType As Type, aTargetFits As Func(Of Type, Boolean)) As MethodInfo
            Dim lCandidates As List(Of MethodInfo) = GetType(CustomMapper).GetMethods(BindingFlags.Public Or BindingFlags.Static).
                Where(Function(aMethod) aMethod.Name = "Map" AndAlso Not aMethod.IsGenericMethodDefinition AndAlso aMethod.GetParameters().Length = 2).
                Where(Function(aMethod) aMethod.GetParameters()(0).ParameterType.IsAssignableFrom(aSourceType) AndAlso aTargetFits(aMethod.GetParameters()(1).ParameterType)).
                ToList()
            Dim lMostSpecific As List(Of MethodInfo) = lCandidates.Where(Function(aMethod) lCandidates.All(Function(aOther) IsAsSpecific(aMethod, aOther))).ToList()
            Return If(lMostSpecific.Count = 1, lMostSpecific(0), Nothing)
        End Function

        Private Shared Function IsAsSpecific(aMethod As MethodInfo, aOther As MethodInfo) As Boolean
            Dim lParameters As ParameterInfo() = aMethod.GetParameters()
            Dim lOthers As ParameterInfo() = aOther.GetParameters()
            Return lOthers(0).ParameterType.IsAssignableFrom(lParameters(0).ParameterType) AndAlso lOthers(1).ParameterType.IsAssignableFrom(lParameters(1).ParameterType)
        End Function

    End Class

End Namespace
