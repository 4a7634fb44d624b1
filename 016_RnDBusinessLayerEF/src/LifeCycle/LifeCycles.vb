' Exposes lifecycle headers and lifecycle types from the session's Entity Framework context as
' queryable DTOs. GetAll builds on the parameterless GetHeaders, which projects every lifecycle
' row into a LifeCycleDTO, and then applies the OData query options to it. The typed GetHeaders
' instead starts from one lifecycle type and follows its link rows to the active lifecycles.
' GetLifeCycleTypes loads all type rows and gives each a description, taken from the LifeCycleType
' enum or from a matching RndvRtCl row. HasLifeCycleOfLifeCycleType reports whether a type has any
' link rows.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.LifeCycle
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports System.Data.Entity
Imports System.Web.Http.OData.Query

Namespace LifeCycle
    Public Class LifeCycles
        Inherits SessionObject
        Implements ILifeCycles

        ''' <summary>
        ''' Friend limits construction to this assembly; the session goes to the base class, which
        ''' provides the Session.Context that every method here queries.
        ''' </summary>
        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Gets the active lifecycle headers of the given lifecycle type.
        ''' </summary>
        ''' <returns>IQueryable(Of LifeCycleDTO)</returns>
        Public Function GetHeaders(aLifeCycleType As String) As IQueryable(Of LifeCycleDTO) Implements ILifeCycles.GetHeaders
            ' SingleOrDefault returns Nothing when no type has this value, which leads to the
            ' empty result below. It throws if two type rows share the same LCTYPE_VALUE.
            Dim lRndvLcType = Session.Context.RndvLcType _
                    .SingleOrDefault(Function(x) x.LCTYPE_VALUE.Equals(aLifeCycleType))

            If Not lRndvLcType Is Nothing Then
                ' This query starts from a loaded entity's RndvLcLcType collection rather than
                ' from a context set, so it runs in memory. The null checks on RndvLcLc and RndvSs
                ' therefore guard real null references. Results are sorted by Description and then
                ' wrapped with AsQueryable.
                Return (From t In lRndvLcType.RndvLcLcType.Select(Function(x) x.RndvLc)
                        Where t.ACTIVE = NullableBool.True
                        Select New LifeCycleDTO With {
                                .ID = t.LC,
                                .Version = t.VERSION,
                                .AllowModify = t.ALLOW_MODIFY,
                                .Description = t.DESCRIPTION,
                                .ShortDescription = t.LC_DESC,
                                .StatusAfterReanalysis = t.SS_AFTER_REANALYSIS,
                                .EffectiveFrom = t.EFFECTIVE_FROM,
                                .EffectiveTill = t.EFFECTIVE_TILL,
                                .LifeCycle = t.LC_LC,
                                .LifeCycleVersion = t.LC_LC_VERSION,
                                .LifeCycleDescription = If(t.RndvLcLc Is Nothing, Nothing, t.RndvLcLc.DESCRIPTION),
                                .Name = t.NAME,
                                .Status = t.SS,
                                .StatusDescription = If(t.RndvSs Is Nothing, Nothing, t.RndvSs.DESCRIPTION),
                                .StatusStyle1 = If(t.RndvSs Is Nothing, Nothing, t.RndvSs.SS_STYLE1),
                                .IsTemplate = t.IS_TEMPLATE,
                                .LogHistory = t.LOG_HS,
                                .InitialStatus = 1000002}).OrderBy(Function(x) x.Description).AsQueryable
            End If
            ' An unknown type yields an empty queryable rather than Nothing, so callers can always
            ' enumerate the result.
            Return (New List(Of LifeCycleDTO)).AsQueryable
        End Function

        ''' <summary>
        ''' Gets all lifecycle headers.
        ''' </summary>
        ''' <returns>IQueryable(Of LifeCycleDTO)</returns>
        Public Function GetAll(aDataQueryOptions As ODataQueryOptions(Of LifeCycleDTO)) As IQueryable(Of LifeCycleDTO) Implements ILifeCycles.GetAll

            ' The headers query is still unexecuted here, so ApplyTo can compose the OData filter,
            ' ordering and paging onto the projection before it is sent to the database.
            Dim qry = GetHeaders()

            Return aDataQueryOptions.ApplyTo(qry).AsNoTracking().AsQueryable

        End Function

        ''' <summary>
        ''' Gets all lifecycle headers.
        ''' </summary>
        ''' <returns>IQueryable(Of LifeCycleDTO)</returns>
        Public Function GetHeaders() As IQueryable(Of LifeCycleDTO) Implements ILifeCycles.GetHeaders
            ' Unlike the typed overload, this query keeps inactive lifecycles, applies no ordering
            ' and also fills UNIQUE_ID. It remains an Entity Framework query until enumerated.
            Return (From lc In Session.Context.RndvLc
                    Select New LifeCycleDTO With {
                                .ID = lc.LC,
                                .Version = lc.VERSION,
                                .AllowModify = lc.ALLOW_MODIFY,
                                .Description = lc.DESCRIPTION,
                                .ShortDescription = lc.LC_DESC,
                                .StatusAfterReanalysis = lc.SS_AFTER_REANALYSIS,
                                .EffectiveFrom = lc.EFFECTIVE_FROM,
                                .EffectiveTill = lc.EFFECTIVE_TILL,
                                .LifeCycle = lc.LC_LC,
                                .LifeCycleVersion = lc.LC_LC_VERSION,
                                .LifeCycleDescription = If(lc.RndvLcLc Is Nothing, Nothing, lc.RndvLcLc.DESCRIPTION),
                                .Name = lc.NAME,
                                .Status = lc.SS,
                                .StatusDescription = If(lc.RndvSs Is Nothing, Nothing, lc.RndvSs.DESCRIPTION),
                                .StatusStyle1 = If(lc.RndvSs Is Nothing, Nothing, lc.RndvSs.SS_STYLE1),
                                .IsTemplate = lc.IS_TEMPLATE,
                                .LogHistory = lc.LOG_HS,
                                .InitialStatus = 1000002,
                                .UNIQUE_ID = lc.UNIQUE_ID})
        End Function

        ''' <summary>
        ''' Gets all lifecycle types
        ''' </summary>
        ''' <param name="aOqo">The OData Query Options</param>
        ''' <returns>IQueryable(Of LifeCycleTypeDTO)</returns>
        Public Function GetLifeCycleTypes(aOqo As ODataQueryOptions(Of LifeCycleTypeDTO)) As IQueryable(Of LifeCycleTypeDTO) _
            Implements ILifeCycles.GetLifeCycleTypes

            ' ToList loads every type row first, because the loop below uses Enum methods and a
            ' separate lookup that cannot run inside the database query.
            Dim lLcTypeList = (From lLcType In Session.Context.RndvLcType
                               Select New _
                                   LifeCycleTypeDTO With {
                                       .ID = lLcType.LCTYPE,
                                       .LifeCycleType = lLcType.LCTYPE_VALUE,
                                       .UNIQUE_ID = lLcType.UNIQUE_ID}).ToList
            Dim lLCTypeDTOList As New List(Of LifeCycleTypeDTO)
            For Each lLCTypeDTO In lLcTypeList
                Dim lLCTypeDescription As String = ""
                ' Enum.IsDefined with a string compares it against the enum's member names. When
                ' the stored value is such a name, Enum.Parse yields that member, and its
                ' GetDescription text is used.
                If System.Enum.IsDefined(GetType(LifeCycleType), lLCTypeDTO.LifeCycleType) Then
                    lLCTypeDescription =
                        CType(System.Enum.Parse(GetType(LifeCycleType), lLCTypeDTO.LifeCycleType), LifeCycleType).GetDescription()
                Else
                    ' For values that are not enum member names, the description comes from the
                    ' first RndvRtCl row whose RT_CL equals the value. This issues one extra query
                    ' per such type.
                    Dim lRndvRtCl = (From lRtCl In Session.Context.RndvRtCl
                                     Where lRtCl.RT_CL = lLCTypeDTO.LifeCycleType
                                     Select lRtCl).FirstOrDefault
                    If lRndvRtCl Is Nothing Then
                        ' A type that matches neither an enum member nor an RndvRtCl row is left
                        ' out of the result, rather than being returned with an empty description.
                        Continue For
                    Else
                        lLCTypeDescription = lRndvRtCl.DESCRIPTION
                    End If
                End If
                lLCTypeDTO.LifeCycleTypeDescription = lLCTypeDescription
                lLCTypeDTOList.Add(lLCTypeDTO)
            Next
            ' When no options are given, the full list is returned. Otherwise the options are
            ' applied to the in-memory list, so filtering and paging happen after all rows have
            ' been loaded.
            If aOqo Is Nothing Then
                Return lLCTypeDTOList.AsQueryable()
            Else
                Return aOqo.ApplyTo(lLCTypeDTOList.AsQueryable()).AsNoTracking().AsQueryable()
            End If
        End Function

        ''' <summary>
        ''' Determines whether any lifecycle is linked to the given lifecycle type
        ''' </summary>
        ''' <returns>Boolean</returns>
        Public Function HasLifeCycleOfLifeCycleType(aRequestClassType As String) As Boolean _
            Implements ILifeCycles.HasLifeCycleOfLifeCycleType

            ' This lookup throws on duplicate LCTYPE_VALUE rows, like the typed GetHeaders. A type
            ' with no row, or with no link rows, gives False.
            Dim lLcType = Session.Context.RndvLcType.SingleOrDefault(Function(x) x.LCTYPE_VALUE.Equals(aRequestClassType))
            If Not lLcType Is Nothing AndAlso Not lLcType.RndvLcLcType Is Nothing AndAlso lLcType.RndvLcLcType.Count > 0 Then
                Return True
            Else
                Return False
            End If
        End Function

    End Class

End Namespace
