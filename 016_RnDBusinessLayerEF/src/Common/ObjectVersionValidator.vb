' Answers version questions for several kinds of versioned configuration entities by handing each
' call to a validator for that entity's kind. The public methods differ only in how they pick the
' no-active-item behaviour: GetActiveVersion overloads ask the validator to raise an error and
' return just the version number, while the TryGet overloads ask it to handle the case silently
' and return the whole ObjectVersion. Validators are created on first use from a fixed chain of
' type checks and cached by entity type name, and all of them share the session given to the
' constructor. The nested generic base gives each validator the DbSet of its entity type and lets
' subclasses supply query criteria for each kind of id.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Model.EF
Imports LorriVio.Logger
Imports OEC = System.Data.Entity.Core.Objects

Namespace Common

	Partial Public Class ObjectVersionValidator

#Region "Fields"

		''' <summary>
		''' Shared by all instances; written to only when a validator is requested for an
		''' unsupported entity type.
		''' </summary>
		Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(ObjectVersionValidator))
		''' <summary>
		''' Handed unchanged to every validator this instance creates, so all validators work
		''' against the same session and context.
		''' </summary>
		Private ReadOnly mSession As ISession(Of RnDConnection)
		''' <summary>
		''' Keyed by the simple type name after proxy types are resolved. Entries are added on first
		''' use and never removed, so each validator kind is built at most once per
		''' ObjectVersionValidator.
		''' </summary>
		Private ReadOnly mVersionValidators As Dictionary(Of String, IVersionValidator) = New Dictionary(Of String, IVersionValidator)()

#End Region

#Region "Constructors"

		''' <summary>
		''' Friend, so only code in this assembly can create an instance. The session is kept, but
		''' nothing touches it until a validator is first requested.
		''' </summary>
		Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
			mSession = aSession
		End Sub

#End Region

#Region "Publicly exposed methods"

		Public Function GetNextPossibleVersion(Of TEntity As {Class, IConfigurationalEntityWithVersioning})(ByVal aId As Decimal) As Decimal
			' The next version number is worked out by the entity kind's validator. This class
			' only selects and caches that validator.
			Return GetVersionValidator(Of TEntity)().GetNextPossibleVersion(aId)
		End Function

		Public Function GetNextPossibleVersionForParameterProfile(ByVal aId As Decimal, ByVal aContext As Decimal,
																  ByVal aKey1 As String, ByVal aKey2 As String,
																  ByVal aKey3 As String, ByVal aKey4 As String,
																  ByVal aKey5 As String) As Decimal

			' Always routes to the RndvPp validator whatever the caller holds. The context id and
			' the five keys are passed on unchanged.
			Return GetVersionValidator(Of RndvPp)().GetNextPossibleVersionForParameterProfile(aId, aContext, aKey1, aKey2, aKey3, aKey4, aKey5)
		End Function

		Public Function GetActiveVersion(Of TEntity As {Class, IConfigurationalEntityWithVersioning})(ByVal aId As Decimal, ByVal aPreferredVersion As Decimal) As Decimal
			' The validator is told to raise an error when no active item exists. Only the Version
			' field of the returned ObjectVersion reaches the caller.
			Return GetVersionValidator(Of TEntity)().GetActiveVersion(aId, aPreferredVersion, VersionValidatorBehavior.RaiseErrorIfNoActiveItemFound).Version
		End Function

		Public Function GetActiveVersion(Of TEntity As {Class, IConfigurationalEntityWithVersioning})(
		ByVal aId As Decimal,
		ByVal aPreferredVersion As Decimal,
		ByVal aContextId As Decimal,
		ByVal aContextKey1 As String,
		ByVal aContextKey2 As String,
		ByVal aContextKey3 As String,
		ByVal aContextKey4 As String,
		ByVal aContextKey5 As String) As Decimal
			' Same pattern as the simpler overload, adding a context id and five context keys to
			' narrow the lookup.
			Return GetVersionValidator(Of TEntity)().GetActiveVersion(aId, aPreferredVersion, aContextId, aContextKey1, aContextKey2, aContextKey3, aContextKey4, aContextKey5, VersionValidatorBehavior.RaiseErrorIfNoActiveItemFound).Version
		End Function

		Public Function GetActiveVersion(Of TEntity As {Class, IConfigurationalEntityWithVersioning})(
		ByVal aId As Decimal,
		ByVal aPreferredVersion As Decimal,
		ByVal aContextId As Decimal) As Decimal
			Return GetVersionValidator(Of TEntity)().GetActiveVersion(aId, aPreferredVersion, aContextId, VersionValidatorBehavior.RaiseErrorIfNoActiveItemFound).Version
		End Function

		''' <summary>
		''' Accepts a nullable id. The base validator's nullable-id criteria throw
		''' NotSupportedException unless a subclass overrides them.
		''' </summary>
		Public Function GetActiveVersion(Of TEntity As {Class, IConfigurationalEntityWithVersioning})(ByVal aId As Decimal?, ByVal aPreferredVersion As Decimal) As Decimal
			Return GetVersionValidator(Of TEntity)().GetActiveVersion(aId, aPreferredVersion, VersionValidatorBehavior.RaiseErrorIfNoActiveItemFound).Version
		End Function

		Public Function TryGetActiveVersion(ByVal aEntityType As Type, ByVal aId As Decimal, ByVal aPreferredVersion As Decimal) As ObjectVersion
			' The type is given at run time rather than as a generic argument. It still goes
			' through the same proxy resolution and cache as the generic overloads.
			Return GetVersionValidator(aEntityType).GetActiveVersion(aId, aPreferredVersion, VersionValidatorBehavior.HandleSilentlyIfNoActiveItemFound)
		End Function

		Public Function TryGetActiveVersion(Of TEntity As {Class, IConfigurationalEntityWithVersioning})(
		ByVal aId As Decimal,
		ByVal aPreferredVersion As Decimal,
		ByVal aContextId As Decimal,
		ByVal aContextKey1 As String,
		ByVal aContextKey2 As String,
		ByVal aContextKey3 As String,
		ByVal aContextKey4 As String,
		ByVal aContextKey5 As String) As ObjectVersion

			Return GetVersionValidator(Of TEntity)().GetActiveVersion(aId, aPreferredVersion, aContextId, aContextKey1, aContextKey2, aContextKey3, aContextKey4, aContextKey5, VersionValidatorBehavior.HandleSilentlyIfNoActiveItemFound)
		End Function

		Public Function TryGetActiveVersion(Of TEntity As {Class, IConfigurationalEntityWithVersioning})(
		ByVal aId As Decimal,
		ByVal aPreferredVersion As Decimal,
		ByVal aContextId As Decimal) As ObjectVersion

			Return GetVersionValidator(Of TEntity)().GetActiveVersion(aId, aPreferredVersion, aContextId, VersionValidatorBehavior.HandleSilentlyIfNoActiveItemFound)
		End Function

		Public Function TryGetActiveVersion(Of TEntity As {Class, IConfigurationalEntityWithVersioning})(ByVal aId As Decimal, ByVal aPreferredVersion As Decimal) As ObjectVersion
			Return GetVersionValidator(Of TEntity)().GetActiveVersion(aId, aPreferredVersion, VersionValidatorBehavior.HandleSilentlyIfNoActiveItemFound)
		End Function

		Public Function TryGetActiveOrDefaultVersion(Of TEntity As {Class, IConfigurationalEntityWithVersioning})(ByVal aId As Decimal, ByVal aPreferredVersion As Decimal, Optional ByVal aIncludeEditingVersion As Boolean = True) As ObjectVersion
			' Unlike the other methods, this one passes an extra True and aIncludeEditingVersion
			' to the validator. aIncludeEditingVersion stays True unless the caller passes False.
			Return GetVersionValidator(Of TEntity)().GetActiveVersion(aId, aPreferredVersion, VersionValidatorBehavior.HandleSilentlyIfNoActiveItemFound, True, aIncludeEditingVersion)
		End Function

#End Region

#Region "Utility methods"

		Private Function GetVersionValidator(ByVal aEntityType As Type) As IVersionValidator
			' For an Entity Framework dynamic proxy type this returns the mapped entity type, so a
			' lazily loaded proxy gets the same validator as its plain class. Any other type comes
			' back unchanged.
			Dim lObjectType As Type = OEC.ObjectContext.GetObjectType(aEntityType)
			Dim lEntityName As String = lObjectType.Name

			' Cache hit: the validator built by an earlier call is reused along with its DbSet.
			If mVersionValidators.ContainsKey(lEntityName) Then
				Return mVersionValidators(lEntityName)
			Else
				Dim lVersionValidator As IVersionValidator
				' Each test uses Is on exact types, so a subclass of a listed type matches nothing
				' and ends in the error branch. For example, GetType(RndvMt) builds an
				' RndvMtVersionValidator once, and later calls return the cached one.
				If lObjectType Is GetType(SampleTypeRecord) Then : lVersionValidator = New RndvStVersionValidator(mSession)
				ElseIf lObjectType Is GetType(RndvScht) Then : lVersionValidator = New RndvSchtVersionValidator(mSession)
				ElseIf lObjectType Is GetType(RequestTemplateRecord) Then : lVersionValidator = New RndvRtVersionValidator(mSession)
				ElseIf lObjectType Is GetType(RndvPp) Then : lVersionValidator = New RndvPpVersionValidator(mSession)
				ElseIf lObjectType Is GetType(RndvPr) Then : lVersionValidator = New RndvPrVersionValidator(mSession)
				ElseIf lObjectType Is GetType(RndvMt) Then : lVersionValidator = New RndvMtVersionValidator(mSession)
				ElseIf lObjectType Is GetType(RndvIp) Then : lVersionValidator = New RndvIpVersionValidator(mSession)
				ElseIf lObjectType Is GetType(RndvIe) Then : lVersionValidator = New RndvIeVersionValidator(mSession)
				ElseIf lObjectType Is GetType(RndvAu) Then : lVersionValidator = New RndvAuVersionValidator(mSession)
				ElseIf lObjectType Is GetType(RndvLc) Then : lVersionValidator = New RndvLcVersionValidator(mSession)
				ElseIf lObjectType Is GetType(RndvWt) Then : lVersionValidator = New RndvWtVersionValidator(mSession)
				ElseIf lObjectType Is GetType(RndvPlt) Then : lVersionValidator = New RndvPltVersionValidator(mSession)
				ElseIf lObjectType Is GetType(RndvCy) Then : lVersionValidator = New RndvCyVersionValidator(mSession)
				ElseIf lObjectType Is GetType(RndvEt) Then : lVersionValidator = New RndvEtVersionValidator(mSession)
				ElseIf lObjectType Is GetType(RndvFr) Then : lVersionValidator = New RndvFrVersionValidator(mSession)
				ElseIf lObjectType Is GetType(RndvLy) Then : lVersionValidator = New RndvLyVersionValidator(mSession)
				ElseIf lObjectType Is GetType(RndvComp) Then : lVersionValidator = New RndvCompVersionValidator(mSession)
				ElseIf lObjectType Is GetType(RndvTk) Then : lVersionValidator = New RndvTkVersionValidator(mSession)
				ElseIf lObjectType Is GetType(RndvWfTp) Then : lVersionValidator = New RndvWfTpVersionValidator(mSession)
				Else
					' Reached for any type not in the chain. The same text is logged and then
					' thrown as a BusinessException.
					Dim lErrorMessage As String = $"Version validation cannot be performed on type {lEntityName}, it is not supported."
					Log.ErrorFormat("{0} - Possible solution would be to extend the Version validator to support the requested type ({1}).", lErrorMessage, lEntityName)
					Throw New BusinessException(lErrorMessage)
				End If

				' The validator is stored only after it has been built. An unsupported type
				' therefore leaves nothing in the cache and throws again on every call.
				mVersionValidators.Add(lEntityName, lVersionValidator)
				Return lVersionValidator
			End If
		End Function

		Private Function GetVersionValidator(Of TEntity As {Class, IConfigurationalEntityWithVersioning})() As IVersionValidator
			' The generic form just forwards GetType(TEntity), so both forms share one cache.
			Return GetVersionValidator(GetType(TEntity))
		End Function

#End Region

		Partial Private MustInherit Class VersionValidatorBase(Of TEntity As {Class, IConfigurationalEntityWithVersioning, IEntityWithLifecycle})
			Implements IVersionValidator

#Region "Fields"

			''' <summary>
			''' Set once in the constructor. Because validators are cached, each entity kind gets
			''' one set per ObjectVersionValidator.
			''' </summary>
			Private mEntitySet As DbSet(Of TEntity)
			Private mSession As ISession(Of RnDConnection)

#End Region

#Region "Abstract properties"

			''' <summary>
			''' Each concrete validator reports through these three flags which kinds of id it
			''' handles.
			''' </summary>
			Protected MustOverride ReadOnly Property StringBasedIdIsSupported As Boolean
			Protected MustOverride ReadOnly Property DecimalBasedIdIsSupported As Boolean
			Protected MustOverride ReadOnly Property ContextBasedIdIsSupported As Boolean

#End Region

#Region "Abstract methods"

			''' <summary>
			''' Criteria are built as expression trees rather than delegates so Entity Framework can
			''' translate them into the database query. Kinds that support only decimal ids override
			''' the decimal overload alone; the others then refuse the search.
			''' </summary>
			Protected Overridable Function GenerateIdBasedSearchCriteria(ByVal aId As Decimal, ByVal aContextId As Decimal,
																		  ByVal aContextKey1 As String, ByVal aContextKey2 As String,
																		  ByVal aContextKey3 As String, ByVal aContextKey4 As String,
																		  ByVal aContextKey5 As String) As Expression(Of Func(Of TEntity, Boolean))
				' Default for kinds without context key support; only subclasses that override it
				' can search by context keys.
				Throw New NotSupportedException($"Entities of type {GetType(TEntity).Name} do not support context key based search.")
			End Function
			''' <summary>
			''' The only criteria builder every subclass must supply, since all validators must
			''' support a plain decimal id.
			''' </summary>
			Protected MustOverride Function GenerateIdBasedSearchCriteria(ByVal aId As Decimal) As Expression(Of Func(Of TEntity, Boolean))
			Protected Overridable Function GenerateIdBasedSearchCriteria(ByVal aId As Decimal?) As Expression(Of Func(Of TEntity, Boolean))
				' Default for kinds that need an id. A subclass that accepts a missing id must
				' override this overload.
				Throw New NotSupportedException($"Entities of type {GetType(TEntity).Name} do not support a missing id.")
			End Function
			Protected Overridable Function GenerateIdBasedSearchCriteria(ByVal aId As Decimal, ByVal aContextId As Decimal) As Expression(Of Func(Of TEntity, Boolean))
				' Default refusal for a search by id plus context id without keys.
				Throw New NotSupportedException($"Entities of type {GetType(TEntity).Name} do not support context based search.")
			End Function

#End Region

#Region "Constructors"

			Public Sub New(ByVal aSession As ISession(Of RnDConnection))
				' The set is taken from the session's context, so queries built from it run in the
				' same context as the rest of the session.
				mEntitySet = aSession.Context.Set(Of TEntity)
				mSession = aSession
			End Sub

#End Region

		End Class
	End Class
End Namespace
