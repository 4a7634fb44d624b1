Imports System.Configuration
Imports System.ServiceModel
Imports Moq
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Licensing
Imports RnD.BusinessLayer.EF.MethodDefinition
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.SpreadSheet
Imports RnD.BusinessLayer.Interfaces.UserManagement
Imports RnD.Common
Imports RnD.Common.Model
Imports RnD.Common.Enums
Imports RnD.Common.Enums.FunctionalAccessRights
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.SubstitutionSyntax
Imports Siemens.OpcenterLorriVioLibrary.ConfigSection.UniconnectParsers
Imports Xunit

<Collection("LicenseServer")>
Public Class Part016Tests

    ''' <summary>
    ''' The refusing licence stand-in, hosted in the test at the address App.config's client endpoint names.
    ''' </summary>
    Private Shared Function HostLicenseServer() As ServiceHost
        Dim lHost As New ServiceHost(GetType(LicenseServerStandIn.RefusingLicenseServer), New Uri("http://localhost:18733/LicenseServer"))
        lHost.AddServiceEndpoint(GetType(RnD.BusinessLayer.EF.LicenseServer.IServerLicenseManager), New BasicHttpBinding(), String.Empty)
        lHost.Open()
        Return lHost
    End Function

    ''' <summary>
    ''' The licence check a session makes first: the licence server grants no server licence, so
    ''' the grant fails with the business error.
    ''' </summary>
    <Fact>
    Public Sub TryGrant_WhenTheLicenseServerGrantsNothing_IsRefused()
        Using HostLicenseServer()
            Dim lError = Assert.Throws(Of BusinessException)(Sub() LicenseManager.TryGrant("TestDb", "WSDualHttpBinding_IServerLicenseChecker"))
            Assert.Equal("No server license is available!", lError.Message)
        End Using
    End Sub

    ''' <summary>A session made as the programs make it (connection string from App.config) asks for the server licence first and is refused.</summary>
    <Fact>
    Public Sub ASessionFromTheConfiguredConnection_IsRefusedItsServerLicence()
        Using HostLicenseServer()
            Dim lError = Assert.Throws(Of BusinessException)(Function() New SessionFactory().Create("OpcenterLorriVio", DatabaseAccessMode.InMove))
            Assert.Equal("No server license is available!", lError.Message)
        End Using
    End Sub

    Private Shared Function Cell(aId As Decimal, aName As String, aValue As Double?, Optional aFormula As String = Nothing) As MethodCellHeaderDTO
        Return New MethodCellHeaderDTO With {.CellId = aId, .Cell = aName, .ValueF = aValue, .CalculationFormula = aFormula,
            .CellType = If(aFormula Is Nothing, CellType.SingleLineEditBox, CellType.CalculatedField)}
    End Function

    ''' <summary>A sample method's calculated cell, evaluated through the business layer's method sheet and 007's evaluator.</summary>
    <Fact>
    Public Sub MethodSheetEvaluation_CalculatesTheCellFromTheOtherCells()
        Dim lMethod As New MethodFullDTO With {.MethodCells = New List(Of MethodCellHeaderDTO) From {
            Cell(1, "Mass", 2.5), Cell(2, "Volume", Nothing, "Mass * 4 + Round(0.26, 1)")}}
        Dim lResult = New MethodSheetEvaluator(Nothing).EvaluateCalculations(lMethod, 2)
        Assert.Equal("Volume", lResult.Cell)
        Assert.Equal(10.3D, lResult.ValueF)
    End Sub

    <Fact>
    Public Sub MethodSheetEvaluation_KeepsTheStoredValuesOfTheOtherCalculatedCells()
        Dim lMethod As New MethodFullDTO With {.MethodCells = New List(Of MethodCellHeaderDTO) From {
            Cell(1, "Mass", 2.5), Cell(2, "Volume", 5, "Mass * 4"), Cell(3, "Density", Nothing, "Mass / Volume")}}
        Assert.Equal(0.5D, New MethodSheetEvaluator(Nothing).EvaluateCalculations(lMethod, 3).ValueF)
    End Sub

    <Fact>
    Public Sub MethodSheetEvaluation_GivesNothingForACellThatDoesNotResolve()
        Dim lMethod As New MethodFullDTO With {.MethodCells = New List(Of MethodCellHeaderDTO) From {
            Cell(1, "Mass", Nothing), Cell(2, "Volume", 5, "Mass * 4")}}
        Assert.Null(New MethodSheetEvaluator(Nothing).EvaluateCalculations(lMethod, 2))
    End Sub

    ''' <summary>A formula reads a spreadsheet cell of the method by its address (B2: second row, second column, of the first sheet).</summary>
    <Fact>
    Public Sub MethodSheetEvaluation_ReadsTheMethodsSpreadsheetCells()
        Dim lSheet As New MethodCellHeaderDTO With {.CellId = 3, .Cell = "Sheet", .CellType = CellType.SpreadSheet, .SpreadSheet = New SpreadSheetDTO With {
            .Sheets = New List(Of WorkSheetDTO) From {New WorkSheetDTO With {.Rows = New List(Of SheetRowDTO) From {
                New SheetRowDTO With {.ID = 1, .Cells = New List(Of SheetCellDTO) From {New SheetCellDTO With {.ID = 1, .Value = "4"}}}}}}}}
        Dim lMethod As New MethodFullDTO With {.MethodCells = New List(Of MethodCellHeaderDTO) From {
            Cell(1, "Mass", 2.5), Cell(2, "Volume", Nothing, "Mass * Sheet['B2']"), lSheet}}
        Assert.Equal(10D, New MethodSheetEvaluator(Nothing).EvaluateCalculations(lMethod, 2).ValueF)
    End Sub

    Private Shared Function TaskKey(aType As String, aId As String, aValue As String, Optional aShortDescription As String = "") As TaskKeyDTO
        Return New TaskKeyDTO With {.ColumnType = aType, .ColumnID = aId, .ColumnValue = aValue, .ShortDescription = aShortDescription}
    End Function

    ''' <summary>
    ''' The values of a task's SQL substitutions, with the context the business layer builds
    ''' for them (TaskKey.GetSubstitutions): the task's keys and the conversion functions.
    ''' </summary>
    <Fact>
    Public Sub SubstitutionsOfATaskSql_TakeTheTaskKeysAndFunctions()
        Dim lContext As New SubstitutionEvaluationContext(Nothing) With {.TaskDefinition = New TaskDefinitionFullDTO With {.TaskKeys = New List(Of TaskKeyDTO) From {
            TaskKey("RndvSt", "ST", "42"), TaskKey("RndvStAu", "21", "Can 5l", "Packaging")}}}
        lContext.Add(New RnD.Common.SubstitutionSyntax.Conversion.Conversion())
        Dim lValues = New RnD.BusinessLayer.EF.SubstitutionSyntax.SubstitutionSyntax(Nothing).GetSubstitutionsWithValues(
            "where ST = {Task.TaskKeys[""RndvSt""][""ST""]} and AU = '{Task.TaskKeys[""RndvStAu""][""Packaging""]}' and X = {VB:Conversion.ToDecimal(""1.5"")}", lContext)
        Assert.Equal({"42", "Can 5l", "1.5"}, lValues.Select(Function(x) x.Value).ToArray())
    End Sub

    ''' <summary>A linked attribute key is matched by its short description, the attribute table's own key by its column; the index picks among matches.</summary>
    <Fact>
    Public Sub TaskKeysMatchOnShortDescriptionOrColumnAndIndex()
        Dim lContext As New SubstitutionEvaluationContext(Nothing) With {.TaskDefinition = New TaskDefinitionFullDTO With {.TaskKeys = New List(Of TaskKeyDTO) From {
            TaskKey("RndvStAu", "21", "a", "Packaging"), TaskKey("RndvAu", "AU", "b", "Packaging"), TaskKey("RndvAu", "AU", "c")}}}
        Assert.Equal("|b|c|", New Substitutions().Substitute(
            "{Task.TaskKeys[""RndvStAu""][""21""]}|{Task.TaskKeys[""RndvAu""][""AU""]}|{Task.TaskKeys[""RndvAu""][""AU""][1]}|{Task.TaskKeys[""RndvAu""][""AU""][2]}", lContext))
    End Sub

    ''' <summary>A customer library's section holding 001's element (see README).</summary>
    Public Class UniconnectSection
        Inherits ConfigurationSection
        <ConfigurationProperty("uniconnectParsers")>
        Public ReadOnly Property UniconnectParsers As UniconnectParsersElement
            Get
                Return CType(Me("uniconnectParsers"), UniconnectParsersElement)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' 001's element and 011's section read from the configuration file. Mono leaves a
    ''' missing required attribute unset (where .NET refuses the section), so the element gives no value.
    ''' </summary>
    <Fact>
    Public Sub ConfigurationSectionsAreReadFromTheConfigFile()
        Dim lParsers = CType(ConfigurationManager.GetSection("uniconnect"), UniconnectSection).UniconnectParsers
        Assert.True(lParsers.SaveUnilinkFiles)
        Assert.Equal("/var/unilink/", lParsers.UnilinkFileLocation)
        Assert.Equal("TestEventManager", RnD.EventManager.Configuration.EventManagerConfiguration.Instance.EventManagerName)
        Assert.False(RnD.EventManager.Configuration.EventManagerConfiguration.Instance.IsHistoryEnabled)

        Dim lWithout = CType(ConfigurationManager.GetSection("uniconnectWithoutSave"), UniconnectSection).UniconnectParsers
        Assert.True(lWithout.ElementInformation.Properties("saveUnilinkFiles").IsRequired)
        Assert.Null(lWithout.SaveUnilinkFiles)
    End Sub

    ''' <summary>
    ''' The EXFN section as the business layer uses it: the command of the response's type names the
    ''' instance (the configured host when the response names none), the token is asked of the
    ''' configured authorization server first; a type with no command is not sent.
    ''' </summary>
    <Fact>
    Public Sub EXFNResponse_IsPostedWithItsTokenToTheCommandOfItsType()
        Dim lReceived As New List(Of String)
        Using lListener As New Net.HttpListener()
            lListener.Prefixes.Add("http://localhost:18744/")
            lListener.Start()
            Dim lServer = Threading.Tasks.Task.Run(Sub()
                                       For Each lAnswer In {"{""access_token"":""T1""}", ""}
                                           Dim lContext = lListener.GetContext()
                                           Using lReader As New IO.StreamReader(lContext.Request.InputStream)
                                               lReceived.Add(lContext.Request.Url.AbsolutePath & " " & lReader.ReadToEnd())
                                           End Using
                                           Dim lBytes = Text.Encoding.UTF8.GetBytes(lAnswer)
                                           lContext.Response.OutputStream.Write(lBytes, 0, lBytes.Length)
                                           lContext.Response.Close()
                                       Next
                                   End Sub)
            Assert.True(RnD.BusinessLayer.EF.Integration.Integration.SendEXFNResponse(New IntegrationResponseObject("{""a"":1}", Nothing, Guid.NewGuid()) With {.ResponseType = "Sample"}))
            lServer.Wait()
        End Using
        Assert.Equal({"/token grant_type=client_credentials", "/exfn {""a"":1}"}, lReceived)
        Assert.False(RnD.BusinessLayer.EF.Integration.Integration.SendEXFNResponse(New IntegrationResponseObject("{}", Nothing, Guid.NewGuid()) With {.ResponseType = "Other"}))
    End Sub

    ''' <summary>A session with licence management on, for a database the server granted nothing.</summary>
    Private Shared Function UserLicenseAuthorizationOf(aLicenses As RnD.BusinessLayer.EF.LicenseServer.RnDSuiteLicenses, Optional aNamedUser As NullableBool = NullableBool.Null) As UserLicenseAuthorization
        Dim lUser As New Mock(Of IUser)
        lUser.Setup(Function(u) u.GetHeader(It.IsAny(Of Decimal))).Returns(New UserFullDTO With {.NamedUser = aNamedUser})
        Dim lSession As New Mock(Of ISession(Of RnDConnection))
        lSession.SetupGet(Function(s) s.IsLicenseManagementEnabled).Returns(True)
        lSession.SetupGet(Function(s) s.ConnectionIdentifier).Returns("NotGrantedDb")
        lSession.SetupGet(Function(s) s.Licenses).Returns(aLicenses)
        lSession.SetupGet(Function(s) s.User).Returns(lUser.Object)
        Return New UserLicenseAuthorization(lSession.Object)
    End Function

    Private Shared Function UserLicenseAuthorizationOfAnUngrantedDatabase() As UserLicenseAuthorization
        Return UserLicenseAuthorizationOf(New RnD.BusinessLayer.EF.LicenseServer.RnDSuiteLicenses With {.QualityMgtConcurrentClient = 5})
    End Function

    ''' <summary>A user licence for a licensed module is refused without a server licence for the session's database.</summary>
    <Fact>
    Public Sub UserLicence_ForALicensedModuleWithoutAServerLicence_IsRefused()
        Assert.False(UserLicenseAuthorizationOfAnUngrantedDatabase().TryGrantUserLicense(APPLIC.Quality))
    End Sub

    <Fact>
    Public Sub UserLicence_IsNeededOnlyForQualitySpecificationAndFormulationAndNotForExemptFeatures()
        Dim lAuthorization = UserLicenseAuthorizationOfAnUngrantedDatabase()
        Assert.True(lAuthorization.TryGrantUserLicense(APPLIC.General))
        Assert.True(lAuthorization.TryGrantUserLicense(APPLIC.Specification, FEATURE.SpecificationWatchInCalculationsModification))
        Assert.True(lAuthorization.TryGrantUserLicense(APPLIC.Quality, FEATURE.UsMgt))
        Assert.False(lAuthorization.TryGrantUserLicense(APPLIC.Quality, FEATURE.FmMgt))
    End Sub

    ''' <summary>A pool with the only seats decides named or concurrent; with both, the user's NamedUser flag (messages untranslated: no resources).</summary>
    <Fact>
    Public Sub UserLicenceMessage_NamesTheLicenceTypeThePoolsOrTheUserRequire()
        Assert.Equal("UnauthorizedNoConcurrentLicense", UserLicenseAuthorizationOfAnUngrantedDatabase().GetUserLicenseMessage(APPLIC.Quality))
        Assert.Equal("UnauthorizedNoUserLicense", UserLicenseAuthorizationOf(New RnD.BusinessLayer.EF.LicenseServer.RnDSuiteLicenses With {.SpecificationMgtNamedUser = 5}).GetUserLicenseMessage(APPLIC.Specification))
        Dim lBothPools As New RnD.BusinessLayer.EF.LicenseServer.RnDSuiteLicenses With {.FormulaMgtConcurrentClient = 5, .FormulaMgtNamedUser = 5}
        Assert.Equal("UnauthorizedNoUserLicense", UserLicenseAuthorizationOf(lBothPools, NullableBool.True).GetUserLicenseMessage(APPLIC.Formulation))
        Assert.Equal("UnauthorizedNoConcurrentLicense", UserLicenseAuthorizationOf(lBothPools).GetUserLicenseMessage(APPLIC.Formulation))
    End Sub

    ''' <summary>A licence server for the grant rules: it grants the server licences it is given and counts the user-licence requests that reach it.</summary>
    <ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single)>
    Public Class GivenLicencesServer
        Inherits LicenseServerStandIn.RefusingLicenseServer
        Implements RnD.BusinessLayer.EF.LicenseServer.IServerLicenseManager
        Public Licences As RnD.BusinessLayer.EF.LicenseServer.RnDSuiteLicenses
        Public UserLicenceRequests As Integer
        Public Shadows Function TryGrant(aDatabaseName As String) As RnD.BusinessLayer.EF.LicenseServer.RnDSuiteLicenses Implements RnD.BusinessLayer.EF.LicenseServer.IServerLicenseManager.TryGrant
            Return Licences
        End Function
        Public Shadows Function TryGrantUserLicense(aDatabase As String, aModule As String, aUsername As String, aHost As String, aNamedUser As Boolean, aExternalUser As Boolean) As Boolean Implements RnD.BusinessLayer.EF.LicenseServer.IServerLicenseManager.TryGrantUserLicense
            UserLicenceRequests += 1
            Return False
        End Function
    End Class

    Private Shared Function GrantOf(aServer As GivenLicencesServer, aDatabase As String, aIsGsmSession As Boolean) As String
        Using lHost As New ServiceHost(aServer, New Uri("http://localhost:18733/LicenseServer"))
            lHost.AddServiceEndpoint(GetType(RnD.BusinessLayer.EF.LicenseServer.IServerLicenseManager), New BasicHttpBinding(), String.Empty)
            lHost.Open()
            Return Assert.Throws(Of BusinessException)(Function() LicenseManager.TryGrant(aDatabase, "WSDualHttpBinding_IServerLicenseChecker", aIsGsmSession)).Message
        End Using
    End Function

    ''' <summary>A GSM session needs the GSM licence, any other session one of the four suite licences: each is refused with only the other kind.</summary>
    <Fact>
    Public Sub TryGrant_RefusesASessionTheLicencesOfTheOtherKind()
        Dim lSuiteOnly As New GivenLicencesServer With {.Licences = New RnD.BusinessLayer.EF.LicenseServer.RnDSuiteLicenses With {
            .RnDSuiteQualityManagement = True, .RnDSuiteSpecificationManagement = True, .RnDSuiteQualityTask = True, .RnDSuiteSCC = True}}
        Assert.Equal("No server license is available!", GrantOf(lSuiteOnly, "GsmDb", True))
        Dim lGsmOnly As New GivenLicencesServer With {.Licences = New RnD.BusinessLayer.EF.LicenseServer.RnDSuiteLicenses With {.RnDSuiteGSM = True}}
        Assert.Equal("No server license is available!", GrantOf(lGsmOnly, "SuiteDb", False))
    End Sub

    ''' <summary>A refused first grant leaves no entry behind: a later user licence for that database is refused without asking the server.</summary>
    <Fact>
    Public Sub TryGrant_RefusedFirst_LeavesNoClientForUserLicences()
        Dim lServer As New GivenLicencesServer With {.Licences = New RnD.BusinessLayer.EF.LicenseServer.RnDSuiteLicenses}
        GrantOf(lServer, "NotGrantedDb", False)
        Assert.False(UserLicenseAuthorizationOfAnUngrantedDatabase().TryGrantUserLicense(APPLIC.Quality))
        Assert.Equal(0, lServer.UserLicenceRequests)
    End Sub

    ''' <summary>A connection name the configuration lacks ends the session's start before the licence server is asked.</summary>
    <Fact>
    Public Sub ASessionForAnUnknownConnection_NamesTheMissingConnectionString()
        Dim lError = Assert.Throws(Of BusinessException)(Function() New SessionFactory().Create("NoSuchConnection", DatabaseAccessMode.InMove))
        Assert.Equal("Connection String with name 'NoSuchConnection' can not be found.", lError.Message)
    End Sub

    ''' <summary>A select dialog's statement comes back from its token; each token is new, and a token changed on the way is refused.</summary>
    <Fact>
    Public Sub SqlStatementToken_RoundTrips_DiffersEachTime_AndRefusesAChangedToken()
        Dim lStatement = "SELECT DESCRIPTION, STYPE as VALUEFIELD_STYPE FROM RndSuite.RndvStype"
        Dim lToken = MultiColumn.MultiColumnValueList.SqlStatementEncryption.EncryptString(lStatement)
        Assert.Equal(lStatement, MultiColumn.MultiColumnValueList.SqlStatementEncryption.DecryptString(lToken))
        Assert.NotEqual(lToken, MultiColumn.MultiColumnValueList.SqlStatementEncryption.EncryptString(lStatement))
        Dim lChanged = Convert.FromBase64String(lToken)
        lChanged(0) = lChanged(0) Xor CByte(1)
        Assert.Throws(Of System.Security.Cryptography.CryptographicException)(Function() MultiColumn.MultiColumnValueList.SqlStatementEncryption.DecryptString(Convert.ToBase64String(lChanged)))
    End Sub

End Class
