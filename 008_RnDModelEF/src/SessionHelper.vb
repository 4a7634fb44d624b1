' Opens and closes a database session for one user by running two stored procedures on the store
' connection taken from an EntityConnection. The constructor only records the settings and the
' connection. SetConnectionCommand builds the RndprSetConnection command from those settings on
' first use and caches it, and InitSessionIfValidUser runs it and turns its output parameters into
' a SessionIdentifier. DisposeSession later runs the cached RndprEndConnection command with that
' identifier's SessionId. The helper never opens the connection, so it must already be open when
' either method runs.
Imports System.Data.Common
Imports System.Data.Entity.Core.EntityClient
Imports RnD.Common.Enums

Public Class SessionHelper
  ''' <summary>
  ''' These settings are read only once, when the set-connection command is first built, so they
  ''' stay fixed for the life of this instance.
  ''' </summary>
  Private mDatabaseAccessMode As DatabaseAccessMode
  Private mUseDataLanguagePref As NullableBool
  Private mDataLanguage As String
  Private mApplicationUserName As String

  ''' <summary>
  ''' Both commands are created from this provider connection, not from the EntityConnection, so
  ''' they run directly against the store.
  ''' </summary>
  Private ReadOnly mConnection As DbConnection = Nothing

  ''' <summary>
  ''' Stays Nothing until SetConnectionCommand is first read, and is reused on every read after
  ''' that.
  ''' </summary>
  Private mSetConnectionCommand As DbCommand = Nothing
  Private mEndConnectionCommand As DbCommand = Nothing

  Public Sub New(ByVal aConnection As EntityConnection, ByVal databaseAccessMode As DatabaseAccessMode, Optional ByVal aApplicationUserName As String = Nothing, Optional ByVal aUseDataLanguagePref As NullableBool = NullableBool.Undefined, Optional ByVal aDataLanguage As String = Nothing)
    mDatabaseAccessMode = databaseAccessMode
    mUseDataLanguagePref = aUseDataLanguagePref
    mDataLanguage = aDataLanguage
    mApplicationUserName = aApplicationUserName

    If aConnection Is Nothing Then
      Throw New ArgumentNullException
    End If

    ' An EntityConnection with no store connection is rejected here rather than failing later in
    ' CreateCommand.
    If aConnection.StoreConnection Is Nothing Then
      Throw New ArgumentException("The underlying DbConnection is not initialized.")
    End If

    mConnection = aConnection.StoreConnection
  End Sub

  Private ReadOnly Property SetConnectionCommand As DbCommand
    Get

      ' The same command and parameter objects are reused for every call, so output values from
      ' the last run stay readable until the next one.
      If mSetConnectionCommand IsNot Nothing Then
        Return mSetConnectionCommand
      End If

      mSetConnectionCommand = mConnection.CreateCommand

      With mSetConnectionCommand
        .CommandType = CommandType.StoredProcedure
        .CommandText = "[RndSuite].[RndprSetConnection]"

        Dim dbaValue As String = mDatabaseAccessMode.GetDescription()

        Dim configAccessParameter = .CreateParameter
        With configAccessParameter
          .ParameterName = "asConfigAccess"
          .DbType = DbType.String
          .Size = 1
          .Direction = ParameterDirection.Input
          .Value = dbaValue
        End With

        ' Only an explicit False sends "F". Undefined and True both send "T", so with the
        ' constructor default (Undefined) the preference is sent as "T".
        Dim useDataLanguagePrefValue As String = "T"

        If mUseDataLanguagePref = NullableBool.[False] Then
          useDataLanguagePrefValue = "F"
        End If

        Dim useDataLanguagePrefParameter = .CreateParameter
        With useDataLanguagePrefParameter
          .ParameterName = "@asUseDataLanguagePref"
          .DbType = DbType.String
          .Size = 1
          .Direction = ParameterDirection.Input
          .Value = useDataLanguagePrefValue
        End With

        Dim sessionIdParameter = .CreateParameter
        With sessionIdParameter
          .ParameterName = "asSessionId"
          .DbType = DbType.Guid
          .Direction = ParameterDirection.Output
          .Value = DBNull.Value
        End With

        ' The -1 is only the starting value. After execution, a DBNull here turns into an empty
        ' string in InitSessionIfValidUser, which then returns Nothing.
        Dim userIdParameter = .CreateParameter
        With userIdParameter
          .ParameterName = "anUserId"
          .DbType = DbType.Decimal
          .Size = 12
          .Direction = ParameterDirection.Output
          .Value = -1
        End With

        Dim userNameParameter = .CreateParameter
        With userNameParameter
          .ParameterName = "asUserName"
          .DbType = DbType.String
          .Size = 255
          .Direction = ParameterDirection.Output
          .Value = String.Empty
        End With

        Dim userFirstNameParameter = .CreateParameter
        With userFirstNameParameter
          .ParameterName = "asFirstName"
          .DbType = DbType.String
          .Size = 200
          .Direction = ParameterDirection.Output
          .Value = String.Empty
        End With

        Dim userMiddleNameParameter = .CreateParameter
        With userMiddleNameParameter
          .ParameterName = "asMiddleName"
          .DbType = DbType.String
          .Size = 200
          .Direction = ParameterDirection.Output
          .Value = String.Empty
        End With

        Dim userLastNameParameter = .CreateParameter
        With userLastNameParameter
          .ParameterName = "asLastName"
          .DbType = DbType.String
          .Size = 200
          .Direction = ParameterDirection.Output
          .Value = String.Empty
        End With

        Dim applicationUserNameParameter = .CreateParameter
        With applicationUserNameParameter
          .ParameterName = "asApplicationUserName"
          .DbType = DbType.String
          .Size = 255
          .Direction = ParameterDirection.Input
          ' This is Nothing when the caller omitted the optional application user name.
          .Value = mApplicationUserName
        End With

        .Parameters.Add(sessionIdParameter)
        .Parameters.Add(userIdParameter)
        .Parameters.Add(userNameParameter)
        .Parameters.Add(userFirstNameParameter)
        .Parameters.Add(userMiddleNameParameter)
        .Parameters.Add(userLastNameParameter)
        .Parameters.Add(configAccessParameter)
        .Parameters.Add(useDataLanguagePrefParameter)
        .Parameters.Add(applicationUserNameParameter)

        'We need to add the @asDataLanguage as last parameter otherwise the ordering of the parameter will fail
        If mDataLanguage IsNot Nothing Then
          ' When no data language was given, this parameter is left off the command entirely
          ' rather than sent as an empty value.
          Dim dataLanguageParameter = .CreateParameter
          With dataLanguageParameter
            .ParameterName = "@asDataLanguage"
            .DbType = DbType.String
            .Size = 20
            .Direction = ParameterDirection.Input
            .Value = mDataLanguage
          End With
          .Parameters.Add(dataLanguageParameter)
        End If

      End With

      Return mSetConnectionCommand

    End Get
  End Property

  ''' <summary>
  ''' Returns the SessionIdentifier only if the user is a valid user. ONly checks if the user is recognized in the database.
  ''' Null is returned if the user was not valid.
  ''' </summary>
  ''' <returns></returns>
  Public Function InitSessionIfValidUser() As SessionIdentifier

    ' Results come back only through the output parameters of the cached command, which the lines
    ' below read.
    SetConnectionCommand.ExecuteNonQuery()

    ' DBNull.ToString gives an empty string, so an unset user id means an unknown user. A returned
    ' 42 gives "42" and continues, and so does 0.
    If String.IsNullOrEmpty(SetConnectionCommand.Parameters.Item("anUserId").Value.ToString()) Then
      Return Nothing
    End If

    ' InvariantCulture keeps the decimal conversion independent of the thread culture.
    Dim lSessionId = New SessionIdentifier With
    {
      .DatabaseUserId = Convert.ToDecimal(SetConnectionCommand.Parameters.Item("anUserId").Value, Globalization.CultureInfo.InvariantCulture),
      .DatabaseUserName = SetConnectionCommand.Parameters.Item("asUserName").Value.ToString(),
      .DatabaseUserFirstName = SetConnectionCommand.Parameters.Item("asFirstName").Value.ToString(),
      .DatabaseUserMiddleName = SetConnectionCommand.Parameters.Item("asMiddleName").Value.ToString(),
      .DatabaseUserLastName = SetConnectionCommand.Parameters.Item("asLastName").Value.ToString()
    }
    ' A session Guid is expected whenever a user id came back, because a DBNull here cannot be
    ' cast to Guid.
    lSessionId.SessionId = DirectCast(SetConnectionCommand.Parameters.Item("asSessionId").Value, Guid)

    Return lSessionId
  End Function

  ''' <summary>
  ''' Pass the SessionId from the SessionIdentifier that InitSessionIfValidUser returned, so that
  ''' this ends the same session.
  ''' </summary>
  Public Sub DisposeSession(ByVal aSessionId As Guid)
    ' Overwriting the single input on the cached command means each call ends exactly the session
    ' it was given.
    EndConnectionCommand.Parameters.Item("asSessionId").Value = aSessionId
    EndConnectionCommand.ExecuteNonQuery()

  End Sub

  ''' <summary>
  ''' This command is built lazily like SetConnectionCommand. Its one input starts as DBNull and is
  ''' replaced by DisposeSession before each run.
  ''' </summary>
  Private ReadOnly Property EndConnectionCommand As DbCommand
    Get

      If mEndConnectionCommand IsNot Nothing Then
        Return mEndConnectionCommand
      End If

      mEndConnectionCommand = mConnection.CreateCommand

      With mEndConnectionCommand
        .CommandType = CommandType.StoredProcedure
        .CommandText = "[RndSuite].[RndprEndConnection]"

        Dim sessionIdParameter = .CreateParameter
        With sessionIdParameter
          .ParameterName = "asSessionId"
          .DbType = DbType.Guid
          .Direction = ParameterDirection.Input
          .Value = DBNull.Value
        End With
        .Parameters.Add(sessionIdParameter)

      End With

      Return mEndConnectionCommand

    End Get
  End Property


End Class

''' <summary>
''' Plain holder that InitSessionIfValidUser fills from the procedure's output parameters.
''' DisposeSession needs its SessionId.
''' </summary>
Public Class SessionIdentifier
  Public Property SessionId As Guid
  Public Property DatabaseUserId As Decimal
  Public Property DatabaseUserName As String
  Public Property DatabaseUserFirstName As String
  Public Property DatabaseUserMiddleName As String
  Public Property DatabaseUserLastName As String

End Class
