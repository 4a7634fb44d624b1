Imports System.Net
Imports System.IO
Imports System.Text
Imports LorriVio.Logger
Imports RnD.Common.Configuration
Imports Newtonsoft.Json.Linq
Imports RnD.Common.Configuration.Sections.CallCommands
Imports RnD.Common.Configuration.Sections
Imports RnD.Model.EF

Namespace Integration
    Public Class Integration
        Inherits EF.Base.BusinessObject
        Implements RnD.BusinessLayer.Interfaces.Integration.IIntegration

#Region " Constructors "

        Friend Sub New(ByVal aSession As EF.Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

#End Region


        ''' <summary>
        ''' Method adds the integration response to the list of integration messages
        ''' </summary>
        ''' <param name="aIntegResponseObject">Integration response object containing all necessary message information</param>
        Public Sub ResponseList(ByVal aIntegResponseObject As RnD.Common.Model.IntegrationResponseObject) Implements RnD.BusinessLayer.Interfaces.Integration.IIntegration.ResponseList
            Session.IntegrationResponses.Add(aIntegResponseObject)
        End Sub

        ''' <summary>
        ''' This method invokes the custom function.
        ''' </summary>
        ''' <param name="aIntegrationObject">The integration object.</param>
        Public Sub InvokeCustomFunction(ByVal aIntegrationObject As RnD.Common.Model.IntegrationObject) Implements RnD.BusinessLayer.Interfaces.Integration.IIntegration.InvokeCustomFunction
            Session.CustomFunctionResolver.GetCustomFunction(Of RnD.CustomFunctionTypes.IIntegrationFunction)(aIntegrationObject.CustomFunctionName).Execute(aIntegrationObject)
        End Sub

        Private Function IIntegration_SendEXFNResponse(ByVal aIntegResponseObject As RnD.Common.Model.IntegrationResponseObject) As Boolean Implements RnD.BusinessLayer.Interfaces.Integration.IIntegration.SendEXFNResponse
            Return SendEXFNResponse(aIntegResponseObject)
        End Function

        Public Shared Function SendEXFNResponse(ByVal aIntegResponseObj As RnD.Common.Model.IntegrationResponseObject) As Boolean
            Dim aEXFNConfig As EXFNConfigSection = EXFNConfiguration.ReadEXFNConfiguration
            Dim aCommandType As String = If(aIntegResponseObj.ResponseType IsNot Nothing, aIntegResponseObj.ResponseType, "Default")

            '//If there is a need to send a lot of integration messages at the same time, the Async version of GetResponse could be used

            '//STAP 1 : Get basic information from the integration response object
            Try
                '//STAP 2 : Select the corresponding command from the configuration file, for the message that is being sent.
                Dim aCallCommand As CommandElement = aEXFNConfig.CallCommands().Cast(Of CommandElement)().FirstOrDefault(Function(x) x.Type IsNot Nothing AndAlso x.Type = aCommandType)
                If aCallCommand Is Nothing Then Throw New Exception(String.Format("No command configuration found for command type {0}!", aCommandType))

                '//STAP 3 : We create the EXFNInstance IP
                Dim aEXFNInstanceIP As String
                'If the IP from the response message is empty, we take the default IP from the configuration file.
                If aIntegResponseObj.IP = Nothing Then
                    aEXFNInstanceIP = aCallCommand.EXFNInstanceIp
                Else
                    'If we receive an IP from the messages, we use it.
                    aEXFNInstanceIP = aIntegResponseObj.IP
                End If

                '//STAP 4 : Create request to which we need to add the header, we add the URL for the corresponding call to be sent
                Dim aEXFNRequest As HttpWebRequest
                aEXFNRequest = Net.WebRequest.Create(String.Format(aCallCommand.EXFNInstanceUrl, aEXFNInstanceIP))
                aEXFNRequest.UseDefaultCredentials = False
                aEXFNRequest.PreAuthenticate = True
                aEXFNRequest.Credentials = New NetworkCredential(aCallCommand.Username, aCallCommand.Password, aEXFNInstanceIP)


                '//STAP 5 : Add HTTP method as POST as it is a call to the EXFN instance - It always needs to be capitalized
                aEXFNRequest.Method = "POST"

                '//STAP 6 : Zet the content type to Json
                aEXFNRequest.ContentType = "application/json"

                '//STAP 7 : Add some required headers to the header collection.
                aEXFNRequest.Headers.Add("Accept-Language", "en-US")

                '       Get the token
                Dim aBearerToken As String
                aBearerToken = GetEXFNAuthorizationToken(aEXFNConfig, aEXFNInstanceIP)
                aEXFNRequest.Headers.Add("Authorization", "Bearer " & aBearerToken)

                '       Calculate the content Length and Upload the data into the request Stream
                Dim aBuffer As Byte()
                Dim aPostStream As Stream

                '//STAP 8 : Put the incoming message in a buffer to help the upload.
                aBuffer = Encoding.UTF8.GetBytes(aIntegResponseObj.Envelope)

                '//STAP 9 : Set the out going content length.
                aEXFNRequest.ContentLength = aBuffer.Length

                '//STAP 10 : Open the stream to the EXFN instance
                aPostStream = aEXFNRequest.GetRequestStream()

                Try
                    '//STAP 11 : Upload the message on the way (stream)
                    aPostStream.Write(aBuffer, 0, aBuffer.Length)

                    '//STAP 12 : Close Stream
                    Dim aReceiveStream As HttpWebResponse = aEXFNRequest.GetResponse()
                    aReceiveStream.Close()
                Finally
                    aPostStream.Close()
                End Try

                Log.InfoFormat("The information from the integration response object {0} was sent.", aIntegResponseObj.ID)
            Catch ex As Exception
                Dim aWebEx As WebException = TryCast(ex, WebException)
                If aWebEx IsNot Nothing AndAlso aWebEx.Response IsNot Nothing Then aWebEx.Response.Close()
                Dim aExceptionMessage As String = String.Format("An exception has been thrown while sending the HTTP request.
                                    The message from the integration response object {0} was NOT sent.", aIntegResponseObj.ID)
                Log.Error(aExceptionMessage, ex)
                Return False
            End Try
            Return True
        End Function

        ''' <summary>
        ''' This method gets the authorization token from the EXFN instance.
        ''' </summary>
        ''' <param name="aEXFNConfigObject">The EXFN config section</param>
        ''' <returns>String containing the token</returns>
        Private Shared Function GetEXFNAuthorizationToken(ByVal aEXFNConfigObject As EXFNConfigSection, ByVal aIP As String) As String
            Dim aAuthRequest As HttpWebRequest = Net.WebRequest.Create(String.Format(aEXFNConfigObject.Authorization.Token.AuthServerUrl, aIP))
            aAuthRequest.Method = "POST"
            aAuthRequest.ContentType = "application/x-www-form-urlencoded"
            aAuthRequest.Host = aIP
            aAuthRequest.ProtocolVersion = HttpVersion.Version11
            Dim aBasicCred As String = Convert.ToBase64String(Encoding.Default.GetBytes("YOUR_CLIENT_ID:YOUR_CLIENT_SECRET"))
            aAuthRequest.Headers.Add("Authorization", "Basic " & aBasicCred)
            Dim aPayload As String = String.Format(aEXFNConfigObject.Authorization.Token.ServerRequestPayload, "&")
            Dim aBuffer As Byte() = Encoding.UTF8.GetBytes(aPayload)
            aAuthRequest.ContentLength = aBuffer.Length

            Dim aPostStream As Stream = aAuthRequest.GetRequestStream()
            Dim aAuthResponse As HttpWebResponse = Nothing
            Dim aResponseBody As String = Nothing
            Try
                aPostStream.Write(aBuffer, 0, aBuffer.Length)

                aAuthResponse = aAuthRequest.GetResponse()

                Using aStream As Stream = aAuthResponse.GetResponseStream()
                    Dim aReader As StreamReader = New StreamReader(aStream)
                    aResponseBody = JObject.Parse(aReader.ReadToEnd()).SelectToken("access_token").ToString()
                    aReader.Close()
                End Using
            Finally
                If aAuthResponse IsNot Nothing Then aAuthResponse.Close()
                aPostStream.Close()
            End Try
            Return aResponseBody
        End Function

#Region " Constants "

        Private Shared ReadOnly Property Log As LorriVio.Logger.ILog = LogManager.GetLogger(GetType(RnD.BusinessLayer.EF.Integration.Integration))

#End Region
    End Class
End Namespace
