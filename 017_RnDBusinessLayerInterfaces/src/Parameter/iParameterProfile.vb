Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums

Namespace Parameter

    ''' <summary>
    ''' Service contract for a single parameter profile. A profile is identified by id and version,
    ''' and every lookup also takes a context and five key strings. GetFull leaves parameter
    ''' properties as they are unless aOverruleParameterProperties is True. CreateNewVersion clones
    ''' the given version, or starts empty when aVersion is Nothing, and makes the previously active
    ''' version inactive.
    ''' </summary>
    Public Interface IParameterProfile

#Region "Methods"

        ''' <summary>
        ''' Gets a parameterprofile by its id and version
        ''' </summary>
        ''' <param name="aParameterProfileId"></param>
        ''' <param name="aParameterVersion"></param>
        ''' <param name="context"></param>
        ''' <param name="aKey1"></param>
        ''' <param name="aKey2"></param>
        ''' <param name="aKey3"></param>
        ''' <param name="aKey4"></param>
        ''' <param name="aKey5"></param>
        ''' <param name="aOverruleParameterProperties"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetFull(aParameterProfileId As Decimal, aParameterVersion As Decimal, context As Decimal, aKey1 As String, aKey2 As String, aKey3 As String, aKey4 As String, aKey5 As String, Optional ByVal aOverruleParameterProperties As Boolean = False) As ParameterProfileFullDTO

        ''' <summary>
        ''' Initializes an empty parameterprofile
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function CreateParameterProfile() As ParameterProfileFullDTO

        ''' <summary>
        ''' Clones the given version (or creates a new empty configuration when aVersion is empty),
        ''' and assigns the clone a new version. Furthermore, the previous active parameterprofile configuration is made inactive
        ''' </summary>
        ''' <param name="aId"></param>
        ''' <param name="aContext"></param>
        ''' <param name="akey1"></param>
        ''' <param name="akey2"></param>
        ''' <param name="akey3"></param>
        ''' <param name="akey4"></param>
        ''' <param name="akey5"></param>
        ''' <param name="aVersion"></param>
        ''' <returns></returns>
        ''' <remarks>Version is an empty modelstate when using object model.</remarks>
        Function CreateNewVersion(ByVal aId As Decimal?, aContext As Decimal, akey1 As String, akey2 As String, akey3 As String, akey4 As String, akey5 As String, aVersion As Decimal?) As ParameterProfileFullDTO

        ''' <summary>
        ''' returns parameterprofile with a certain id and version with editable = True
        ''' </summary>
        ''' <param name="aId"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetEditableVersion(aId As Decimal?, aContext As Decimal, aKey1 As String, aKey2 As String, aKey3 As String, aKey4 As String, aKey5 As String) As ParameterProfileFullDTO

#End Region

    End Interface
End Namespace
