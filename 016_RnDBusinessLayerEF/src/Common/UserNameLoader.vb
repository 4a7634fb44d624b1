' Fills a DTO's user-name display properties from user records. It finds the DTO type's metadata
' by type name and picks properties marked with UserNameAttribute whose names end in "username".
' For each, it reads the sibling property without that suffix as a user id. It looks the user up
' in the session's context: first among already loaded active users, then active users in the
' database, then any user with that id. It writes "last, first" or only the first name, with
' change auto-detection switched off during the lookup.
Imports RnD.BusinessLayer.Interfaces.Common
Imports RnD.Common.Interfaces
Imports RnD.Common
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.MetaData
Imports RnD.BusinessLayer.EF.Exceptions
Imports RnD.BusinessLayer.Interfaces.MetaData
Imports RnD.BusinessLayer.EF.Interfaces

Namespace Common
  Public Class UserNameLoader
    Implements IUserNameLoader

    ''' <summary>
    ''' The caller's session; its context is queried and its configuration is changed temporarily
    ''' during each lookup.
    ''' </summary>
    Private ReadOnly mSession As ISession(Of RnD.Model.EF.RnDConnection)
    Private Shared ReadOnly Log As LorriVio.Logger.ILog = LorriVio.Logger.LogManager.GetLogger(GetType(UserNameLoader))


    Public Sub New(ByVal aFactorySession As ISession(Of RnD.Model.EF.RnDConnection))
      mSession = aFactorySession
    End Sub

    Public Sub Load(aDTO As IBaseDTO) Implements IUserNameLoader.Load
      If aDTO Is Nothing Then
        ' A null DTO is ignored silently.
        Return
      End If

      Dim liTypeMetaData = DTOMetaData.MetaDatas.FirstOrDefault(Function(x) x.Name = aDTO.TypeName)
      If liTypeMetaData Is Nothing Then
        ' Every DTO type passed in must have registered metadata.
        Throw New InconsistencyException(String.Format("Metadata for type {0} was not found!", aDTO.TypeName))
      End If

      Dim liUserNameProperties = liTypeMetaData.Properties.Where(Function(x) x.Attributes.FirstOrDefault(Function(xc1) xc1.GetType = GetType(RnD.Common.Attributes.UserNameAttribute)) IsNot Nothing)
      If liUserNameProperties Is Nothing Then
        Throw New InconsistencyException("No username property found!")
      End If

      For Each liUsernamePropertyMetaData In liUserNameProperties
        ' Case-insensitive suffix check; marked properties without the "username" suffix are
        ' skipped.
        If liUsernamePropertyMetaData.PropertyName.ToLower.EndsWith("username") Then
          ' Cuts the 8-character suffix to find the id property, e.g. "CreatedByUserName" gives
          ' "CreatedBy".
          Dim fioAttrMtdt = liTypeMetaData.Properties.FirstOrDefault(Function(x) x.PropertyName = liUsernamePropertyMetaData.PropertyName.Remove(liUsernamePropertyMetaData.PropertyName.Length - 8))
          Dim userId As Decimal = 0
          Dim value = fioAttrMtdt.GetValue(aDTO)
          ' A null id leaves the name property unchanged.
          If value IsNot Nothing Then
            If Decimal.TryParse(value.ToString(), userId) Then
              ' Keeps the current setting so it can be restored, also in the Finally block.
              Dim cacheAutoDetectChangesEnabled = mSession.Context.Configuration.AutoDetectChangesEnabled
              mSession.Context.Configuration.AutoDetectChangesEnabled = False
              Try
              ' Local searches only entities the context already tracks, without a database query.
              Dim liUser = mSession.Context.RndvUs.Local.FirstOrDefault(Function(x) x.US = userId AndAlso x.ACTIVE = RnD.Common.Enums.NullableBool.True)
              If liUser Is Nothing Then
                liUser = mSession.Context.RndvUs.FirstOrDefault(Function(x) x.US = userId AndAlso x.ACTIVE = RnD.Common.Enums.NullableBool.True)
              End If
              If liUser Is Nothing Then
                Log.WarnFormat("No active user '{0}' was found in the database, searching for inactive ones!", userId)
                ' Last resort: a user in any active state, after a warning is logged.
                liUser = mSession.Context.RndvUs.FirstOrDefault(Function(x) x.US = userId)
              End If
              mSession.Context.Configuration.AutoDetectChangesEnabled = cacheAutoDetectChangesEnabled
              ' A name is written only when both the user and its contact exist; otherwise a
              ' business exception is thrown.
              If liUser IsNot Nothing AndAlso liUser.RndvContact IsNot Nothing Then
                If Not String.IsNullOrEmpty(liUser.RndvContact.LAST_NAME) Then
                  ' E.g. LAST_NAME "Smith" and FIRST_NAME "Ann" give "Smith, Ann".
                  liUsernamePropertyMetaData.SetValue(aDTO, String.Concat(liUser.RndvContact.LAST_NAME, ", ", liUser.RndvContact.FIRST_NAME))
                Else
                  ' With no last name, only the first name is written, without a comma.
                  liUsernamePropertyMetaData.SetValue(aDTO, liUser.RndvContact.FIRST_NAME)
                End If
              Else
                Throw New RnD.Common.Exceptions.BusinessException(String.Format("User with Id {0} is not found!", userId))
              End If
              Finally
                mSession.Context.Configuration.AutoDetectChangesEnabled = cacheAutoDetectChangesEnabled
              End Try
            Else
              ' The id value's text could not be parsed as a decimal.
              Throw New RnD.Common.Exceptions.BusinessException("UserId for " & fioAttrMtdt.PropertyName & " is not a decimal")
            End If
          End If
        End If
      Next
    End Sub
  End Class
End Namespace
