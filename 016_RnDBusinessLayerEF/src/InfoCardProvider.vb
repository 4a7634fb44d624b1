' Fetches, for one sample, request, scheduler event, specification or plate, the info cards with a
' given short description that the caller does not already hold. The public method picks a
' per-object-type helper by ObjectType. Each instance helper builds a filtered query on the Entity
' Framework context and compares its row count with the caller's list. Only when the counts differ
' does it collect the caller's node numbers and pass the query to a shared overload that excludes
' those nodes and maps the remaining rows to DTOs.
Imports RnD.BusinessLayer.Interfaces.ContextProvider
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports LorriVio.Logger

Public Class InfoCardProvider
    Implements IInfoCardProvider

    ''' <summary>
    ''' Context supplied by the constructor and used by every instance helper's query; nothing in
    ''' this class disposes it.
    ''' </summary>
    Private mContext As RnDConnection

    Public Sub New(DatabaseContext As RnD.Model.EF.RnDConnection)
        mContext = DatabaseContext
    End Sub

    ''' <summary>
    ''' Returns an empty list for any ObjectType outside the five cases, and for Specification when
    ''' aVersion has no value; aVersion is read only for specifications.
    ''' </summary>
    Public Function GetInfoCardsByShortDescription(aObjectType As ObjectType, aId As Decimal, aVersion As Decimal?, aIcShortDesc As String, aExistingInfoCards As IEnumerable(Of InfoCardFullDTO)) As IEnumerable(Of InfoCardFullDTO) Implements IInfoCardProvider.GetInfoCardsByShortDescription
        Dim returnInfoCards As New List(Of InfoCardFullDTO)

        Select Case aObjectType
            Case ObjectType.Sample
                returnInfoCards.AddRange(GetMissingSampleInfoCards(aId, aIcShortDesc, aExistingInfoCards))

            Case ObjectType.Request
                returnInfoCards.AddRange(GetMissingRequestInfoCards(aId, aIcShortDesc, aExistingInfoCards))

            Case ObjectType.Scheduler
                returnInfoCards.AddRange(GetMissingSchedulerInfoCards(aId, aIcShortDesc, aExistingInfoCards))

            Case ObjectType.Specification
                ' Specification rows are keyed by id and version together, so without a version no
                ' lookup is attempted.
                If aVersion.HasValue Then
                    returnInfoCards.AddRange(GetMissingSpecificationInfoCards(aId, aVersion.Value, aIcShortDesc, aExistingInfoCards))
                End If

            Case ObjectType.Plate
                returnInfoCards.AddRange(GetMissingPlateInfoCards(aId, aIcShortDesc, aExistingInfoCards))
        End Select

        Return returnInfoCards
    End Function

    Private Function GetMissingSampleInfoCards(aId As Decimal, aIcShortDesc As String, aMatchingInfoCardDtos As IEnumerable(Of InfoCardFullDTO)) As IEnumerable(Of InfoCardFullDTO)
        ' The query stays deferred here: Count below runs it once as a count, and the shared
        ' overload runs it again with the node filter added.
        Dim icQuery As IQueryable(Of RndvScIc) = mContext.RndvScIc.
                Where(Function(x) x.SC = aId AndAlso x.IC_SHORT_DESC.Equals(aIcShortDesc))

        ' Counts are compared as a shortcut. If the caller holds 3 cards and the database has 3
        ' matching rows, an empty list is returned with no second query. If the caller holds 2 of
        ' 3, their node numbers are skipped and the one remaining row is returned. The shortcut
        ' assumes the caller's cards are among the rows this query finds.
        If aMatchingInfoCardDtos.Count <> icQuery.Count Then
            Dim existingNodeNumbers As List(Of Decimal) = GetExistingNodeNumbers(aMatchingInfoCardDtos)

            Return GetMissingSampleInfoCards(icQuery, existingNodeNumbers)
        End If

        Return New List(Of InfoCardFullDTO)
    End Function

    ''' <summary>
    ''' Same pattern as the sample case, filtered on RQ.
    ''' </summary>
    Private Function GetMissingRequestInfoCards(aId As Decimal, aIcShortDesc As String, aMatchingInfoCardDtos As IEnumerable(Of InfoCardFullDTO)) As IEnumerable(Of InfoCardFullDTO)
        Dim icQuery As IQueryable(Of RndvRqIc) = mContext.RndvRqIc.
                Where(Function(x) x.RQ = aId AndAlso x.IC_SHORT_DESC.Equals(aIcShortDesc))

        If aMatchingInfoCardDtos.Count <> icQuery.Count Then
            Dim existingNodeNumbers As List(Of Decimal) = GetExistingNodeNumbers(aMatchingInfoCardDtos)

            Return GetMissingRequestInfoCards(icQuery, existingNodeNumbers)
        End If

        Return New List(Of InfoCardFullDTO)
    End Function

    ''' <summary>
    ''' Same pattern as the sample case, filtered on EV.
    ''' </summary>
    Private Function GetMissingSchedulerInfoCards(aId As Decimal, aIcShortDesc As String, aMatchingInfoCardDtos As IEnumerable(Of InfoCardFullDTO)) As IEnumerable(Of InfoCardFullDTO)
        Dim icQuery As IQueryable(Of RndvSchEvIc) = mContext.RndvSchEvIc.
                Where(Function(x) x.EV = aId AndAlso x.IC_SHORT_DESC.Equals(aIcShortDesc))

        If aMatchingInfoCardDtos.Count <> icQuery.Count Then
            Dim existingNodeNumbers As List(Of Decimal) = GetExistingNodeNumbers(aMatchingInfoCardDtos)

            Return GetMissingSchedulerInfoCards(icQuery, existingNodeNumbers)
        End If

        Return New List(Of InfoCardFullDTO)
    End Function

    ''' <summary>
    ''' Same pattern as the sample case, filtered on SP and SP_VERSION together.
    ''' </summary>
    Private Function GetMissingSpecificationInfoCards(aId As Decimal, aVersion As Decimal, aIcShortDesc As String, aMatchingInfoCardDtos As IEnumerable(Of InfoCardFullDTO)) As IEnumerable(Of InfoCardFullDTO)
        Dim icQuery As IQueryable(Of RndvSpIc) = mContext.RndvSpIc.
                Where(Function(x) x.SP = aId AndAlso x.SP_VERSION = aVersion AndAlso x.IC_SHORT_DESC.Equals(aIcShortDesc))

        If aMatchingInfoCardDtos.Count <> icQuery.Count Then
            Dim existingNodeNumbers As List(Of Decimal) = GetExistingNodeNumbers(aMatchingInfoCardDtos)

            Return GetMissingSpecificationInfoCards(icQuery, existingNodeNumbers)
        End If

        Return New List(Of InfoCardFullDTO)
    End Function

    ''' <summary>
    ''' Same pattern as the sample case, filtered on PL.
    ''' </summary>
    Private Function GetMissingPlateInfoCards(aId As Decimal, aIcShortDesc As String, aMatchingInfoCardDtos As IEnumerable(Of InfoCardFullDTO)) As IEnumerable(Of InfoCardFullDTO)
        Dim icQuery As IQueryable(Of RndvPlIc) = mContext.RndvPlIc.
                Where(Function(x) x.PL = aId AndAlso x.IC_SHORT_DESC.Equals(aIcShortDesc))

        If aMatchingInfoCardDtos.Count <> icQuery.Count Then
            Dim existingNodeNumbers As List(Of Decimal) = GetExistingNodeNumbers(aMatchingInfoCardDtos)

            Return GetMissingPlateInfoCards(icQuery, existingNodeNumbers)
        End If

        Return New List(Of InfoCardFullDTO)
    End Function

    ''' <summary>
    ''' Entity Framework translates the list Contains into a NOT IN condition, so filtering and
    ''' mapping run in the database. An empty skip list lets every row through. ToList executes the
    ''' query and materializes the DTOs.
    ''' </summary>
    Private Shared Function GetMissingSampleInfoCards(aInfoCardQuery As IQueryable(Of RndvScIc), aNodesToSkip As List(Of Decimal)) As List(Of InfoCardFullDTO)
        Return aInfoCardQuery.Where(Function(x) Not aNodesToSkip.Contains(x.ICNODE)).Select(CustomMapper.RndvScIc_FullDTO).ToList
    End Function

    ''' <summary>
    ''' Request counterpart of the sample overload, mapped with the request mapper.
    ''' </summary>
    Private Shared Function GetMissingRequestInfoCards(aInfoCardQuery As IQueryable(Of RndvRqIc), aNodesToSkip As List(Of Decimal)) As List(Of InfoCardFullDTO)
        Return aInfoCardQuery.Where(Function(x) Not aNodesToSkip.Contains(x.ICNODE)).Select(CustomMapper.RndvRqIc_FullDTO).ToList
    End Function

    ''' <summary>
    ''' Scheduler counterpart of the sample overload, mapped with the scheduler mapper.
    ''' </summary>
    Private Shared Function GetMissingSchedulerInfoCards(aInfoCardQuery As IQueryable(Of RndvSchEvIc), aNodesToSkip As List(Of Decimal)) As List(Of InfoCardFullDTO)
        Return aInfoCardQuery.Where(Function(x) Not aNodesToSkip.Contains(x.ICNODE)).Select(CustomMapper.RndvSchEvIc_FullDTO).ToList
    End Function

    ''' <summary>
    ''' Specification counterpart; version filtering is already part of the incoming query.
    ''' </summary>
    Private Shared Function GetMissingSpecificationInfoCards(aInfoCardQuery As IQueryable(Of RndvSpIc), aNodesToSkip As List(Of Decimal)) As List(Of InfoCardFullDTO)
        Return aInfoCardQuery.Where(Function(x) Not aNodesToSkip.Contains(x.ICNODE)).Select(CustomMapper.RndvSpIc_FullDTO).ToList
    End Function

    ''' <summary>
    ''' Plate counterpart of the sample overload, mapped with the plate mapper.
    ''' </summary>
    Private Shared Function GetMissingPlateInfoCards(aInfoCardQuery As IQueryable(Of RndvPlIc), aNodesToSkip As List(Of Decimal)) As List(Of InfoCardFullDTO)
        Return aInfoCardQuery.Where(Function(x) Not aNodesToSkip.Contains(x.ICNODE)).Select(CustomMapper.RndvPlIc_FullDTO).ToList
    End Function

    <Log>
    Private Shared Function GetExistingNodeNumbers(aMatchingInfoCards As IEnumerable(Of InfoCardFullDTO)) As List(Of Decimal)
        Return aMatchingInfoCards.Select(Function(x) x.InfoCardNodeNumber.Value).ToList
    End Function

End Class
