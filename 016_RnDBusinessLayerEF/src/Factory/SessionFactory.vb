' Implements ISessionFactory as a set of Create overloads that each build a new Session from the
' given arguments and return it as ISession(Of RnDConnection). No overload keeps state or checks
' its inputs; picking an overload only picks which Session constructor runs, so the defaults in
' effect come from that constructor and from the Optional values declared here.
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF
Imports RnD.Common.TimeZone
Imports System.Transactions
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.Interfaces.TaskDefinition
Imports System.Runtime.InteropServices
Imports RnD.Common.Enums
Imports RnD.Common

Namespace Factory
Public Class SessionFactory
    Implements ISessionFactory

    Public Function Create(aConnectionString As String, ByVal aTimeZoneId As TimeZoneId, Optional ByVal aIsGsmSession As Boolean = False) As ISession(Of RnDConnection) Implements ISessionFactory.Create
        ' The empty argument slot takes the Session constructor's own default, so only the
        ' connection string, time zone and GSM flag are set by the caller.
        Return New Session(aConnectionString, aTimeZoneId,, aIsGsmSession)
    End Function

    Public Function Create(aSession As ISession(Of RnDConnection)) As ISession(Of RnDConnection) Implements ISessionFactory.Create
        ' Only the connection name is copied from the given session; its time zone is not carried
        ' over, and a Nothing aSession fails when ConnectionName is read.
        Return New Session(aSession.ConnectionName, Nothing,)
    End Function

    Public Function Create(aConnectionName As String) As ISession(Of RnDConnection) Implements ISessionFactory.Create
        ' Every other Session setting comes from that constructor's defaults.
        Return New Session(aConnectionName)
    End Function

    ''' <summary>
    ''' The session's time zone is left unset, so it falls back to the system's default time zone.
    ''' </summary>
    Public Function Create(aConnectionName As String, aDataBaseAccessMode As DatabaseAccessMode) As ISession(Of RnDConnection) Implements ISessionFactory.Create
        ' Casting Nothing to TimeZoneId gives the third argument a type, so the call binds to the
        ' Session constructor whose third parameter is a TimeZoneId.
        Return New Session(aConnectionName, aDataBaseAccessMode, CType(Nothing, TimeZoneId))
    End Function

    Public Function Create(aConnectionString As String, aDataBaseAccessMode As DatabaseAccessMode, aTimeZoneId As TimeZoneId, Optional aTransactionId As Long? = Nothing, Optional aTask As TaskDetails = Nothing, Optional aBrowserGuid As Guid = Nothing, Optional aUseDataLanguagePref As NullableBool = NullableBool.Null, Optional aDataLanguage As String = Nothing, Optional aUserAppLanguagePref As String = Nothing, Optional aSourceConnectionString As String = Nothing, Optional aIsGsmSession As Boolean = False) As ISession(Of RnDConnection) Implements ISessionFactory.Create
        ' Parameters are forwarded in declaration order, so a new Session option must be added
        ' both to this signature and to the matching Session constructor.
        Return New Session(aConnectionString, aDataBaseAccessMode, aTimeZoneId, aTransactionId, aTask, aBrowserGuid, aUseDataLanguagePref, aDataLanguage, aUserAppLanguagePref, aSourceConnectionString, aIsGsmSession)
    End Function

    Public Function Create(aConnectionString As String, aDataBaseAccessMode As DatabaseAccessMode, aTimeZoneId As TimeZoneId, aTransactionScope As TransactionScopeOption, threadSafeCache As ThreadSafeCache, Optional aTransactionId As Long? = Nothing, Optional aIsLicensingEnabled As Boolean = True, Optional aExistingSession As ISession(Of RnDConnection) = Nothing, Optional aIsGsmSession As Boolean = False) As ISession(Of RnDConnection) Implements ISessionFactory.Create

        ' This overload takes aTransactionId before aIsLicensingEnabled, the reverse of the next
        ' overload, so positional callers must follow each signature exactly.
        Return New Session(aConnectionString, aDataBaseAccessMode, aTimeZoneId, aTransactionScope,
                            threadSafeCache,
                            aTransactionId,
                            aIsLicensingEnabled,
                            aExistingSession,
                            aIsGsmSession)
    End Function

    Public Function Create(aConnectionString As String, aDataBaseAccessMode As DatabaseAccessMode, aTimeZoneId As TimeZoneId, aTransactionScope As TransactionScopeOption, Optional aIsLicensingEnabled As Boolean = True, Optional aTransactionId As Long? = Nothing, Optional aBrowserGuid As Guid = Nothing, Optional aExistingSession As ISession(Of RnDConnection) = Nothing, Optional aIsGsmSession As Boolean = False) As ISession(Of RnDConnection) Implements ISessionFactory.Create
        ' Unlike the overload above, this one takes no cache but adds a browser Guid.
        Return New Session(aConnectionString, aDataBaseAccessMode, aTimeZoneId, aTransactionScope, aIsLicensingEnabled, aTransactionId, aBrowserGuid, aExistingSession, aIsGsmSession)
    End Function

    Public Function Create(aConnectionName As String, aDataBaseAccessMode As DatabaseAccessMode, aTimeZoneId As TimeZoneId, aThreadSafeCache As ThreadSafeCache, aLicenses As IRnDSuiteLicenses, Optional aExistingSession As ISession(Of RnDConnection) = Nothing, Optional aTask As TaskDetails = Nothing, Optional aIsGsmSession As Boolean = False, Optional aIsNested As Boolean = True) As ISession(Of RnDConnection) Implements ISessionFactory.Create
        ' Takes a licences object instead of a licensing flag, and aIsNested defaults to True,
        ' unlike the other optional flags here.
        Return New Session(aConnectionName, aDataBaseAccessMode, aTimeZoneId, aThreadSafeCache, aLicenses, aExistingSession, aTask, aIsGsmSession, aIsNested)
    End Function

End Class
End Namespace
