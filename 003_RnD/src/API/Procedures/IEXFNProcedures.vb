Imports RnD.Common.Model

Namespace API.Procedures
    ''' <summary>
    ''' Equipment Interface
    ''' </summary>
    Public Interface IEXFNProcedures
        Inherits IUAFProcedures

        ''' <summary>Calls the command to perform the requested interfacing action.</summary>
        ''' <param name="aIntegResponseObj">The integration response object containing the info required to perform the interfacing action and setting the status of the affected objects according to the information provided in the parameter.</param>
        ''' <returns>True if the process is successful.</returns>
        ''' <remarks>
        ''' </remarks>
        Function CallCommand(aIntegResponseObj As IntegrationResponseObject) As Boolean
    End Interface
End Namespace
