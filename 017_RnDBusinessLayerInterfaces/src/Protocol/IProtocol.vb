Imports RnD.BusinessLayer.Interfaces.Model
Imports System.Data

Namespace Protocol
    Public Interface IProtocol

        ''' <summary>
        ''' Takes no arguments; the caller supplies no id or version for the new protocol.
        ''' </summary>
        Function CreateProtocol() As ProtocolFullDTO
        ''' <summary>
        ''' Get all the protocol information.
        ''' </summary>
        ''' <returns>All the protocol information in the ProtocolFullDTO.</returns>
        ''' <remarks></remarks>
        
        Function GetFull(ByVal aProtocol As Decimal?, ByVal aProtocolVersion As Decimal? ) As ProtocolFullDTO

        ''' <summary>
        ''' Get the protocol with defined ID and version; only the protocol header information.
        ''' </summary>
        ''' <param name="aProtocol">Gets or sets the ID of the current Protocol.</param>
        ''' <param name="aProtocolVersion">Gets or sets the Version of the current Protocol.</param>
        ''' <returns>protocol information in the ProtocolHeaderDTO</returns>
        ''' <remarks></remarks>
        
        Function GetHeader(ByVal aProtocol As Decimal?, ByVal aProtocolVersion As Decimal? ) As ProtocolHeaderDTO

        ''' <summary>
        ''' Validates and updates the current protocol with information from the aNewProtocol.
        ''' </summary>
        ''' <param name="aNewProtocol">Destination protocol.</param>
        ''' <param name="aOldProtocol">Source protocol - each property that was changed will be
        ''' copied from the source to the destination protocol.</param>
        ''' <remarks></remarks>
        
        Sub UpdateProtocol(ByVal aNewProtocol As ProtocolFullDTO, ByVal aOldProtocol As ProtocolFullDTO)

        ''' <summary>
        ''' Creates a new version of an existing protocol.
        ''' </summary>
        ''' <param name="aId">Unique ID of the protocol whose version should be created.</param>
        ''' <param name="aVersion">Version of the protocol to be created.</param>
        ''' <returns>Full information of the requested version for the given protocol.</returns>
        ''' <remarks></remarks>
        
        Function CreateNewVersion(ByVal aId As Decimal?, ByVal aVersion As Decimal?) As ProtocolFullDTO

        ''' <summary>
        ''' Provides access to the highest version of the given protocol.
        ''' </summary>
        ''' <param name="aId">Unique ID of the protocol whose version is to be returned.</param>
        ''' <returns>Full information of the highest version for the given protocol.</returns>
        ''' <remarks></remarks>
        
        Function GetEditableVersion(ByVal aId As Decimal?) As ProtocolFullDTO

        
        ''' <summary>
        ''' Returns an untyped DataTable. The id and version are nullable like the other protocol
        ''' keys.
        ''' </summary>
        Function GetMatrix(aId As Decimal?, aVersion As Decimal?) As DataTable

        
        ''' <summary>
        ''' The header comes as a separate DataTable. Pass the same id and version as to GetMatrix
        ''' so header and data belong to one protocol version.
        ''' </summary>
        Function GetMatrixHeader(aId As Decimal?, aVersion As Decimal?) As DataTable

    End Interface
End Namespace
