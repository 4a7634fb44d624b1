' Declares the IInfoProfile operations for reading, listing, creating, versioning and updating
' info profiles on an abstract class whose members only throw, so the class carries signatures and
' OperationContract markings but no behaviour. Listing comes in two shapes: one takes
' ODataQueryOptions and returns an IQueryable, the other takes filters, ordering and paging as
' plain arguments and returns an ODataWrapper. A call that reaches any member here at run time
' ends in an exception instead of data.
Imports RnD.BusinessLayer.Interfaces.Model
Imports System.ServiceModel
Imports System.Web.Http.OData
Imports System.Web.Http.OData.Query
Imports System.Web.Http.OData.Extensions

Namespace Contracts
    ''' <summary>
    ''' MustInherit blocks direct instantiation. A derived class inherits these throwing bodies, and
    ''' since none is Overridable it can supply behaviour only by re-implementing IInfoProfile with
    ''' its own Implements clauses.
    ''' </summary>
    Public MustInherit Class InfoProfileContracts
        Implements IInfoProfile

        ''' <summary>
        ''' Retrieves the header information for a given id and version
        ''' </summary>
        ''' <param name="aInfoProfileId">The InfoProfile for which the header needs to be retrieved</param>
        ''' <param name="aInfoProfileVersion">The InfoProfileVersion for which the header needs to be retrieved</param>
        ''' <returns>The GC_INFO_PROFILE based on its identifiers</returns>
        <OperationContract()>
        Public Function GetHeaders(aInfoProfileId As Decimal, aInfoProfileVersion As Decimal) As InfoProfileHeaderDTO Implements IInfoProfile.GetHeaders
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Retrieves the InfoProfile for a given id and version
        ''' </summary>
        ''' <param name="aInfoProfileId">The InfoProfile for which the methoddefinition needs to be retrieved</param>
        ''' <param name="aInfoProfileVersion">The InfoProfileVersion for which the methoddefinition needs to be retrieved</param>
        ''' <returns>The Full InfoProfile based on its identifiers</returns>
        <OperationContract()>
        Public Function GetFull(aInfoProfileId As Decimal, aInfoProfileVersion As Decimal) As InfoProfileFullDTO Implements IInfoProfile.GetFull
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' The IQueryable result lets a caller add further query operators before the query runs;
        ''' aInfoFieldType travels beside the OData options rather than inside them.
        ''' </summary>
        <OperationContract()>
        Public Function GetAllHeaders(aOqo As ODataQueryOptions(Of InfoProfileFullDTO), aInfoFieldType As Decimal) As IQueryable(Of InfoProfileFullDTO) Implements IInfoProfile.GetAllHeaders
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")

        End Function
        ''' <summary>
        ''' Overloads GetHeaders with explicit filter, order, skip and take arguments in place of
        ''' ODataQueryOptions. aIncludeCount is False when omitted, and a call made through
        ''' IInfoProfile takes the default declared on the interface, not this one.
        ''' </summary>
        <OperationContract()>
        Public Function GetHeaders(aTaskFilters As List(Of TaskFilterDTO), aOrderBy As String, aSkip As Integer, aTake As Integer, aInfoFieldType As Decimal, Optional aIncludeCount As Boolean = False) As ODataWrapper(Of InfoProfileHeaderDTO) Implements IInfoProfile.GetHeaders
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")

        End Function
        <OperationContract()>
        Public Function GetAllHeadersAttributes(aInfoFieldType As Decimal) As IQueryable(Of InfoProfileFullDTO) Implements IInfoProfile.GetAllHeadersAttributes
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")

        End Function
        ''' <summary>
        ''' New and old profiles share one type, so the compiler cannot catch them passed in the
        ''' wrong order; new comes first.
        ''' </summary>
        <OperationContract()>
        Public Sub UpdateInfoProfile(aNewInfoProfile As InfoProfileFullDTO, aOldInfoProfile As InfoProfileFullDTO) Implements IInfoProfile.UpdateInfoProfile
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub
        <OperationContract()>
        Public Function CreateInfoProfile() As InfoProfileFullDTO Implements IInfoProfile.CreateInfoProfile
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function
        ''' <summary>
        ''' Both identifiers are nullable, so callers may pass Nothing for either, matching the
        ''' shape of the CreateNewVersion members on the other definition contracts.
        ''' </summary>
        <OperationContract()>
        Public Function CreateNewVersion(aInfoProfileId As Decimal?, aInfoProfileVersion As Decimal?) As InfoProfileFullDTO Implements IInfoProfile.CreateNewVersion
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function
        <OperationContract()>
        Public Function GetEditableVersion(aId As Decimal?) As InfoProfileFullDTO Implements IInfoProfile.GetEditableVersion
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Function GetEtIpHeaders(aOqo As ODataQueryOptions(Of InfoProfileFullDTO)) As IQueryable(Of InfoProfileFullDTO) Implements IInfoProfile.GetEtIpHeaders
            Throw New NotImplementedException()
        End Function

    End Class
End Namespace
