' Answers version questions for configurational entities that keep numbered versions, of which at
' most one may be active. It finds the active version, gives the next version number, and decides
' what to return when no active version exists. Each public IVersionValidator method first turns
' an id, optionally with a context id and keys, into a filter expression; the subclass's support
' flags decide which kinds of filter are allowed. The filter then drives a lookup of the single
' active row, checking tracked entities first and the database second. When no suitable active row
' is found, a default version may be chosen; otherwise VersionValidatorBehavior picks between a
' silent result and a BusinessException.
Imports PostSharp.Patterns.Aspects
Imports RnD.BusinessLayer.EF.Aspects
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Interfaces.BL.Common
Imports RnD.BusinessLayer.EF.Model
Imports RnD.Common.Interfaces
Imports RnD.Common.Exceptions
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports System.Linq.Expressions
Imports System.Data.Entity
Imports System.Data.Entity.Core.Objects

Namespace Common
  Partial Public Class ObjectVersionValidator

    <Log>
    Private Class RndvStVersionValidator
      Inherits VersionValidatorBase(Of SampleTypeRecord)

      Public Sub New(aMSession As ISession(Of RnDConnection))
        MyBase.New(aMSession)
      End Sub

      ''' <summary>
      ''' The three flags gate which id-based filter builders may be used. This validator allows
      ''' plain decimal ids only, so every context-based public overload ends in a BusinessException
      ''' before any query runs.
      ''' </summary>
      Protected Overrides ReadOnly Property StringBasedIdIsSupported As Boolean
        Get
          Return False
        End Get
      End Property

      Protected Overrides ReadOnly Property DecimalBasedIdIsSupported As Boolean
        Get
          Return True
        End Get
      End Property

      Protected Overrides ReadOnly Property ContextBasedIdIsSupported As Boolean
        Get
          Return False
        End Get
      End Property

    End Class

    Partial Private MustInherit Class VersionValidatorBase(Of TEntity As {Class, IConfigurationalEntityWithVersioning, IEntityWithLifecycle})
      Implements IVersionValidator

      ''' <summary>
      ''' This context-keyed lookup reports only the active version. It passes -1 as the preferred
      ''' version, so under silent handling a missing active row yields Nothing rather than an
      ''' inactive version.
      ''' </summary>
      Private Function GetActiveVersion(aId As Decimal, aContextId As Decimal, aContextKey1 As String, aContextKey2 As String, aContextKey3 As String, aContextKey4 As String,
                                        aContextKey5 As String, Optional aValidationBehavior As VersionValidatorBehavior = VersionValidatorBehavior.RaiseErrorIfNoActiveItemFound) _
                                                                                                                                                                              As ObjectVersion
        Dim idBasedSearchCriteria = GetIdBasedSearchCriteria(aId, aContextId, aContextKey1, aContextKey2, aContextKey3, aContextKey4, aContextKey5)
        Dim filteredEntityWithActiveVersion As TEntity = Me.GetFilteredEntityWithActiveVersion(idBasedSearchCriteria)

        '1. Handle the situation when there is no active version
        '###
        If filteredEntityWithActiveVersion Is Nothing Then
          Return HandleNoActiveItemCase(aValidationBehavior, aId, -1)
          '###
        End If

        '2. Active version exists - return it
        '###
        Return New ObjectVersion() With {
          .Version = GetVersion(filteredEntityWithActiveVersion),
          .IsActive = True
        }
        '###
      End Function

      ''' <summary>
      ''' Same as the context-keyed form, but for a possibly empty id. Its filter comes from the
      ''' Decimal? builder, which checks no support flag.
      ''' </summary>
      Private Function GetActiveVersion(aId As Decimal?, Optional aValidationBehavior As VersionValidatorBehavior = VersionValidatorBehavior.RaiseErrorIfNoActiveItemFound) As ObjectVersion
        Dim idBasedSearchCriteria = GetIdBasedSearchCriteria(aId)
        Dim filteredEntityWithActiveVersion As TEntity = Me.GetFilteredEntityWithActiveVersion(idBasedSearchCriteria)

        '1. Handle the situation when there is no active version
        '###
        If filteredEntityWithActiveVersion Is Nothing Then
          Return HandleNoActiveItemCase(aValidationBehavior, aId, -1)
          '###
        End If

        '2. Active version exists - return it
        '###
        Return New ObjectVersion() With {
          .Version = GetVersion(filteredEntityWithActiveVersion),
          .IsActive = True
        }
        '###
      End Function

      ''' <summary>
      ''' Decides the result when no active row fits. Silent handling returns the preferred version
      ''' marked inactive, or Nothing when the preferred version is the -1 marker. Error handling
      ''' throws with the entity type and short description, and any other behavior value is logged
      ''' and rejected.
      ''' </summary>
      Private Function HandleNoActiveItemCase(aValidationBehavior As VersionValidatorBehavior, aId As Decimal?, aPreferredVersion As Decimal) As ObjectVersion
        If aValidationBehavior = VersionValidatorBehavior.HandleSilentlyIfNoActiveItemFound Then
          Return If(aPreferredVersion <> -1, New ObjectVersion() With {.Version = aPreferredVersion, .IsActive = False}, Nothing)
        ElseIf aValidationBehavior = VersionValidatorBehavior.RaiseErrorIfNoActiveItemFound Then
          ' aId.Value is read here, so this branch expects an id to be present.
          Throw New BusinessException($"Version {aPreferredVersion} of {GetType(TEntity).Name} with short description {GetShortDescription(aId.Value)} is not active.")
        Else
          Log.ErrorFormat("{0} Possible solution would be to adapt the code.", "Unsupported version validator behavior was requested.")
          Throw New BusinessException("Unsupported version validator behavior was requested.")
        End If
      End Function

      ''' <summary>
      ''' Context-aware twin of the handler above: the silent result also carries the context id,
      ''' and the error text names it.
      ''' </summary>
      Private Function HandleNoActiveItemCase(aValidationBehavior As VersionValidatorBehavior, aId As Decimal, aPreferredVersion As Decimal, aContextId As Decimal) As ObjectVersion
        If aValidationBehavior = VersionValidatorBehavior.HandleSilentlyIfNoActiveItemFound Then
          Return If(aPreferredVersion <> -1, New ObjectVersion() With {.Version = aPreferredVersion, .Context = aContextId, .IsActive = False}, Nothing)
        ElseIf aValidationBehavior = VersionValidatorBehavior.RaiseErrorIfNoActiveItemFound Then
          Throw New BusinessException($"Version {aPreferredVersion} of {GetType(TEntity).Name} with short description {GetShortDescription(aId)} and context {aContextId} is not active.")
        Else
          Log.ErrorFormat("{0} Possible solution would be to adapt the code.", "Unsupported version validator behavior was requested.")
          Throw New BusinessException("Unsupported version validator behavior was requested.")
        End If
      End Function

      ''' <summary>
      ''' Returns the active row for the filter. Only when none is active and aGetDefaultValue is
      ''' True does it fall back to the highest version, or, with aIncludeEditingVersion False, to
      ''' the highest locked inactive one.
      ''' </summary>
      Private Function GetFilteredEntities(aFilterExpression As Expression(Of Func(Of TEntity, Boolean)), aGetDefaultValue As Boolean,
                                           Optional aIncludeEditingVersion As Boolean = True) As TEntity
        Dim filteredEntityWithActiveVersion As TEntity = Me.GetFilteredEntityWithActiveVersion(aFilterExpression)

        If filteredEntityWithActiveVersion Is Nothing And aGetDefaultValue = True Then
          If aIncludeEditingVersion Then
            Return Me.GetFilteredEntitiesWithHighestVersion(aFilterExpression)
          Else
            Return Me.GetFilteredEntitiesWithHighestNotEditingVersion(aFilterExpression)
          End If
        Else
          Return filteredEntityWithActiveVersion
        End If
      End Function

      ''' <summary>
      ''' Finds the single active row for the filter. Entities already tracked in the set's Local
      ''' collection are checked first, so an active row added or changed but not yet saved is seen.
      ''' The database is queried only when Local has no match.
      ''' </summary>
      Private Function GetFilteredEntityWithActiveVersion(aFilterExpression As Expression(Of Func(Of TEntity, Boolean))) As TEntity
        Dim resultList As List(Of TEntity) = mEntitySet.Local.AsQueryable.Where(aFilterExpression). _
                                                          Where(Function(x) x.ACTIVE = NullableBool.True).ToList

        If resultList.Count = 0 Then
          resultList = mEntitySet.Where(aFilterExpression).Where(Function(x) x.ACTIVE = NullableBool.True).ToList
        End If

        ' Two or more active rows break the one-active-version rule and are reported instead of
        ' picking one; for example, Local holding versions 2 and 3, both active, throws here.
        If resultList.Count > 1 Then
          Dim entityType As Type = resultList.First().GetType()
          ' ObjectContext.GetObjectType maps a proxy type to its entity type, so the message shows
          ' the entity name.
          Throw New BusinessException($"There are more than one active item for entity of type {ObjectContext.GetObjectType(entityType).Name}.")
        Else
          Return resultList.FirstOrDefault()
        End If
      End Function

      ''' <summary>
      ''' Queries the database set only, not Local, so unsaved versions are not counted. Returns
      ''' Nothing when no row matches.
      ''' </summary>
      Private Function GetFilteredEntitiesWithHighestVersion(aFilterExpression As Expression(Of Func(Of TEntity, Boolean))) As TEntity
        Return mEntitySet.Where(aFilterExpression).OrderByDescending(Function(x) x.VERSION).FirstOrDefault()
      End Function

      Private Function GetFilteredEntitiesWithHighestNotEditingVersion(aFilterExpression As Expression(Of Func(Of TEntity, Boolean))) As TEntity
        ' Walks versions from the highest down and takes the first that cannot be modified and is
        ' not active. For example, versions 5 (editable), 4 (active) and 3 (locked, inactive)
        ' yield 3.
        Return mEntitySet.Where(aFilterExpression).
                    OrderByDescending(Function(x) x.VERSION).
                    FirstOrDefault(Function(x) x.ALLOW_MODIFY = AllowModify.No AndAlso x.ACTIVE = NullableBool.False)
      End Function

      Private Function GetVersion(aFilteredEntity As TEntity) As Decimal
        Return aFilteredEntity.VERSION
      End Function

      ''' <summary>
      ''' Builds the context-keyed filter only when the entity kind supports context search.
      ''' Otherwise the refusal is logged and thrown, so no query runs with an unsupported filter.
      ''' </summary>
      Private Function GetIdBasedSearchCriteria(aId As Decimal, aContextId As Decimal, aContextKey1 As String, aContextKey2 As String,
                                                aContextKey3 As String, aContextKey4 As String, aContextKey5 As String) As Expression(Of Func(Of TEntity, Boolean))
        Dim errorMessage As String
        '1. Check if current object type supports context based search
        '###
        If ContextBasedIdIsSupported Then
          Return GenerateIdBasedSearchCriteria(aId, aContextId, aContextKey1, aContextKey2, aContextKey3, aContextKey4, aContextKey5)
        Else
          errorMessage = $"Entities of type {GetType(TEntity)} do not support context based search."
          Log.Error(errorMessage)

          Throw New BusinessException(errorMessage)
        End If
        '###
      End Function

      ''' <summary>
      ''' The kind's own criteria decide what a missing id matches.
      ''' </summary>
      Private Function GetIdBasedSearchCriteria(aId As Decimal?) As Expression(Of Func(Of TEntity, Boolean))
        Return GenerateIdBasedSearchCriteria(aId)
      End Function

      ''' <summary>
      ''' Guarded by DecimalBasedIdIsSupported. A Decimal argument binds to this overload rather
      ''' than the Decimal? one, which skips the check.
      ''' </summary>
      Private Function GetIdBasedSearchCriteria(aId As Decimal) As Expression(Of Func(Of TEntity, Boolean))
        If DecimalBasedIdIsSupported Then
          Return GenerateIdBasedSearchCriteria(aId)
        End If
        Dim errorMessage As String = $"Entities of type {GetType(TEntity)} do not support decimal based search."
        Log.Error(errorMessage)
        Throw New BusinessException(errorMessage)
      End Function

      ''' <summary>
      ''' The version after the highest stored one; 1 for an object that has none yet.
      ''' </summary>
      Public Function GetNextPossibleVersion(aId As Decimal) As Decimal Implements IVersionValidator.GetNextPossibleVersion
        ' Example: stored versions 1, 2 and 4 give 5, because the highest stored version is used,
        ' not the count.
        Return GetNextVersion(GetIdBasedSearchCriteria(aId))
      End Function

      Public Function GetNextPossibleVersionForParameterProfile(aId As Decimal, aContext As Decimal, aKey1 As String, aKey2 As String, aKey3 As String, aKey4 As String, aKey5 As String) As Decimal Implements IVersionValidator.GetNextPossibleVersionForParameterProfile
        Return GetNextVersion(GetIdBasedSearchCriteria(aId, aContext, aKey1, aKey2, aKey3, aKey4, aKey5))
      End Function

      Private Function GetNextVersion(aFilterExpression As Expression(Of Func(Of TEntity, Boolean))) As Decimal
        Dim lHighest As TEntity = GetFilteredEntitiesWithHighestVersion(aFilterExpression)
        Return If(lHighest Is Nothing, 1D, GetVersion(lHighest) + 1D)
      End Function

      ''' <summary>
      ''' Plain-id entry point with no context, so the result's Context is 0 and errors come from
      ''' the id-only handler. aGetDefaultValue and aIncludeEditingVersion are exposed only here;
      ''' the other public overloads pass False and True.
      ''' </summary>
      Public Function GetActiveVersion(aId As Decimal, aPreferredVersion As Decimal, Optional aValidationBehavior As VersionValidatorBehavior = VersionValidatorBehavior.RaiseErrorIfNoActiveItemFound,
                                       Optional aGetDefaultValue As Boolean = False, Optional aIncludeEditingVersion As Boolean = True) As ObjectVersion Implements IVersionValidator.GetActiveVersion
        Return GetActiveVersion(GetIdBasedSearchCriteria(aId), aId, Nothing, aPreferredVersion, aValidationBehavior, aGetDefaultValue, aIncludeEditingVersion)
      End Function

      ''' <summary>
      ''' Nullable-id entry point; its filter comes from the Decimal? builder without the decimal
      ''' support check.
      ''' </summary>
      Public Function GetActiveVersion(aId As Decimal?, aPreferredVersion As Decimal, Optional aValidationBehavior As VersionValidatorBehavior = VersionValidatorBehavior.RaiseErrorIfNoActiveItemFound) As ObjectVersion Implements IVersionValidator.GetActiveVersion
        Return GetActiveVersion(GetIdBasedSearchCriteria(aId), aId, Nothing, aPreferredVersion, aValidationBehavior, False, True)
      End Function

      ''' <summary>
      ''' aPreferredId serves as the context id, both in the filter (together with the five keys)
      ''' and in the returned or reported version.
      ''' </summary>
      Public Function GetActiveVersion(aId As Decimal, aPreferredVersion As Decimal, aPreferredId As Decimal, aContextKey1 As String, aContextKey2 As String, aContextKey3 As String, aContextKey4 As String, aContextKey5 As String,
                                       Optional aValidationBehavior As VersionValidatorBehavior = VersionValidatorBehavior.RaiseErrorIfNoActiveItemFound) As ObjectVersion Implements IVersionValidator.GetActiveVersion
        Return GetActiveVersion(GetIdBasedSearchCriteria(aId, aPreferredId, aContextKey1, aContextKey2, aContextKey3, aContextKey4, aContextKey5), aId, aPreferredId, aPreferredVersion, aValidationBehavior, False, True)
      End Function

      ''' <summary>
      ''' Same as above but without keys; the filter uses the two-argument context builder.
      ''' </summary>
      Public Function GetActiveVersion(aId As Decimal, aPreferredVersion As Decimal, aPreferredId As Decimal, Optional aValidationBehavior As VersionValidatorBehavior = VersionValidatorBehavior.RaiseErrorIfNoActiveItemFound) As ObjectVersion Implements IVersionValidator.GetActiveVersion
        Return GetActiveVersion(GetIdBasedSearchCriteria(aId, aPreferredId), aId, aPreferredId, aPreferredVersion, aValidationBehavior, False, True)
      End Function

      ''' <summary>
      ''' The active version, when no version is preferred (-1) or the preferred one is the active
      ''' one. Otherwise, when asked for a default, the highest (or highest not being edited)
      ''' version as inactive; else the no-active-item handling for the preferred version.
      ''' </summary>
      Private Function GetActiveVersion(aFilterExpression As Expression(Of Func(Of TEntity, Boolean)), aId As Decimal?, aContextId As Decimal?, aPreferredVersion As Decimal,
                                        aValidationBehavior As VersionValidatorBehavior, aGetDefaultValue As Boolean, aIncludeEditingVersion As Boolean) As ObjectVersion
        ' Worked cases: with active version 3, a preferred version of -1 or 3 returns {3, active}.
        ' With preferred version 2, a default request returns the highest version, say 4, as
        ' inactive. Without a default request, silent handling returns {2, inactive} and error
        ' handling throws.
        Dim lActive As TEntity = GetFilteredEntityWithActiveVersion(aFilterExpression)
        ' Any negative preferred version counts as no preference, so the active version is
        ' accepted whatever its number.
        If lActive IsNot Nothing AndAlso (aPreferredVersion < 0 OrElse GetVersion(lActive) = aPreferredVersion) Then
          ' A missing context id becomes 0 in the result.
          Return New ObjectVersion() With {.Version = GetVersion(lActive), .IsActive = True, .Context = If(aContextId, 0D)}
        End If

        ' The default lookup runs only when the active row is missing or is not the preferred
        ' version.
        If aGetDefaultValue Then
          Dim lDefault As TEntity = If(aIncludeEditingVersion, GetFilteredEntitiesWithHighestVersion(aFilterExpression), GetFilteredEntitiesWithHighestNotEditingVersion(aFilterExpression))
          ' With no candidate row, control falls through to the no-active-item handling even
          ' though a default was requested.
          If lDefault IsNot Nothing Then
            Return New ObjectVersion() With {.Version = GetVersion(lDefault), .IsActive = False, .Context = If(aContextId, 0D)}
          End If
        End If

        ' When both ids are present, the handler that reports the context runs. Otherwise the
        ' id-only handler runs, which also covers plain-id callers that passed Nothing as the
        ' context.
        If aContextId.HasValue AndAlso aId.HasValue Then
          Return HandleNoActiveItemCase(aValidationBehavior, aId.Value, aPreferredVersion, aContextId.Value)
        End If
        Return HandleNoActiveItemCase(aValidationBehavior, aId, aPreferredVersion)
      End Function

      ''' <summary>
      ''' Two-argument context filter, guarded by the same context-support flag as the keyed form.
      ''' </summary>
      Private Function GetIdBasedSearchCriteria(aId As Decimal, aContextId As Decimal) As Expression(Of Func(Of TEntity, Boolean))
        Dim errorMessage As String
        '1. Check if current object type supports context based search
        '###
        If ContextBasedIdIsSupported Then
          Return GenerateIdBasedSearchCriteria(aId, aContextId)
        Else
          errorMessage = $"Entities of type {GetType(TEntity)} do not support context based search."
          Log.Error(errorMessage)

          Throw New BusinessException(errorMessage)
        End If
        '###
      End Function

      ''' <summary>
      ''' Produces a readable label for error messages: the entity's SHORT_DESC when the row exists
      ''' and has descriptions, otherwise "ID:" followed by the id.
      ''' </summary>
      Protected Function GetShortDescription(id As Decimal) As String
        Dim result As String = $"ID:{id.ToString()}"
        Dim entity As TEntity

        ' Builds the filter directly, bypassing the DecimalBasedIdIsSupported guard, and queries
        ' the database set rather than Local.
        entity = mEntitySet.FirstOrDefault(GenerateIdBasedSearchCriteria(id))

        If entity Is Nothing Then
          Return result
        End If

        ' Only entities implementing IHasDescriptions carry SHORT_DESC; all others fall back to
        ' the ID label.
        Dim hasDescriptions As IHasDescriptions = TryCast(entity, IHasDescriptions)
        If hasDescriptions IsNot Nothing Then
          Return hasDescriptions.SHORT_DESC
        Else
          Return result
        End If
      End Function

    End Class

  End Class
End Namespace
