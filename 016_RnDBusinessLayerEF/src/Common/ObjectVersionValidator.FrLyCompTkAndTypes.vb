' Supplies entity-specific version validators for four model types, each a nested subclass of
' VersionValidatorBase that fixes the generic entity type and turns an identifier into a LINQ
' expression matching that entity's key column (FR, LY, CP or TK). Each subclass overrides the
' base's GenerateIdBasedSearchCriteria overloads and, except RndvFr here, the three IdIsSupported
' flags. The single-decimal overload is the only one that yields a filter in every validator, and
' only the RndvLy validator also takes a nullable id. An interface lists the version lookups,
' using a behavior enum that decides whether a missing active item raises an error. Two small data
' classes carry results.
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common.CommonConstants
Imports RnD.Common.Exceptions

Namespace Common
    Partial Public Class ObjectVersionValidator

#Region " Structures & Enums "

        ''' <summary>
        ''' Selects what a lookup does when no active item exists; every GetActiveVersion overload
        ''' in the interface below defaults to value 0, raising an error.
        ''' </summary>
        Private Enum VersionValidatorBehavior
            RaiseErrorIfNoActiveItemFound = 0
            HandleSilentlyIfNoActiveItemFound = 1
        End Enum

#End Region

#Region " Private Methods "

#Region " Nested Version Validator Classes "

        Partial Private Class RndvFrVersionValidator
            Inherits VersionValidatorBase(Of Global.RnD.Model.EF.RndvFr)

            ''' <summary>
            ''' Builds the filter as an expression tree rather than a compiled delegate, so a LINQ
            ''' provider can translate the comparison on column FR into the query; for example aId =
            ''' 5 keeps only rows whose FR equals 5.
            ''' </summary>
            Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Decimal) As Expression(Of Func(Of Global.RnD.Model.EF.RndvFr, Boolean))
                Return Function(x) x.FR = aId
            End Function

            ''' <summary>
            ''' For this entity only the plain decimal overload yields a filter; the nullable and
            ''' context-keyed overloads throw NotImplementedException, so callers must use the
            ''' decimal form.
            ''' </summary>
            Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Nullable(Of Decimal)) As Expression(Of Func(Of Global.RnD.Model.EF.RndvFr, Boolean))
                Throw New NotImplementedException()
            End Function

            Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Decimal, aContextId As Decimal, aContextKey1 As String, aContextKey2 As String, aContextKey3 As String, aContextKey4 As String, aContextKey5 As String) As Expression(Of Func(Of Global.RnD.Model.EF.RndvFr, Boolean))
                Throw New NotImplementedException()
            End Function
        End Class

        ''' <summary>
        ''' Validator for RndvLy, matched on column LY; it is the only one of the four that also
        ''' accepts a nullable id.
        ''' </summary>
        Private Class RndvLyVersionValidator
            Inherits VersionValidatorBase(Of Global.RnD.Model.EF.RndvLy)

            ''' <summary>
            ''' Passes the session straight to the base constructor; this class keeps no state of
            ''' its own.
            ''' </summary>
            Public Sub New(aMSession As ISession(Of Global.RnD.Model.EF.RnDConnection))
                MyBase.New(aMSession)
            End Sub

            ''' <summary>
            ''' Reports support for string and decimal ids but not context-based ones, which matches
            ''' the overloads below: the single-id forms return filters and the context forms throw.
            ''' </summary>
            Protected Overrides ReadOnly Property StringBasedIdIsSupported As Boolean
                Get
                    Return True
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

            Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Decimal, aContextId As Decimal, aContextKey1 As String, aContextKey2 As String, aContextKey3 As String, aContextKey4 As String, aContextKey5 As String) As Expression(Of Func(Of Global.RnD.Model.EF.RndvLy, Boolean))
                Throw New NotImplementedException()
            End Function

            Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Decimal) As Expression(Of Func(Of Global.RnD.Model.EF.RndvLy, Boolean))
                Return Function(x) x.LY = aId
            End Function

            ''' <summary>
            ''' Reads aId.Value, so the caller must pass a non-null id; Nothing raises
            ''' InvalidOperationException once the filter is evaluated. With aId = 7 the filter
            ''' keeps rows whose LY is 7, the same result as the decimal overload.
            ''' </summary>
            Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Nullable(Of Decimal)) As Expression(Of Func(Of Global.RnD.Model.EF.RndvLy, Boolean))
                Return Function(x) x.LY = aId.Value
            End Function

            ''' <summary>
            ''' The two-argument context overload throws as well, in line with
            ''' ContextBasedIdIsSupported returning False.
            ''' </summary>
            Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Decimal, aContextId As Decimal) As Expression(Of Func(Of Global.RnD.Model.EF.RndvLy, Boolean))
                Throw New NotImplementedException()
            End Function
        End Class

        ''' <summary>
        ''' Validator for RndvComp, matched on column CP; the key column name differs from the type
        ''' name, so keep the lambda in step with the model if the column is renamed.
        ''' </summary>
        Private Class RndvCompVersionValidator
            Inherits VersionValidatorBase(Of Global.RnD.Model.EF.RndvComp)

            Public Sub New(aMSession As ISession(Of Global.RnD.Model.EF.RnDConnection))
                MyBase.New(aMSession)
            End Sub

            ''' <summary>
            ''' Accepts decimal ids only: the string and context forms are reported as unsupported.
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

            Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Decimal, aContextId As Decimal, aContextKey1 As String, aContextKey2 As String, aContextKey3 As String, aContextKey4 As String, aContextKey5 As String) As Expression(Of Func(Of Global.RnD.Model.EF.RndvComp, Boolean))
                Throw New NotImplementedException()
            End Function

            ''' <summary>
            ''' For aId = 12 the filter keeps only rows whose CP equals 12; the other three
            ''' overloads of this class throw NotImplementedException.
            ''' </summary>
            Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Decimal) As Expression(Of Func(Of Global.RnD.Model.EF.RndvComp, Boolean))
                Return Function(x) x.CP = aId
            End Function

            Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Nullable(Of Decimal)) As Expression(Of Func(Of Global.RnD.Model.EF.RndvComp, Boolean))
                Throw New NotImplementedException()
            End Function

            Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Decimal, aContextId As Decimal) As Expression(Of Func(Of Global.RnD.Model.EF.RndvComp, Boolean))
                Throw New NotImplementedException()
            End Function
        End Class

        ''' <summary>
        ''' Validator for RndvTk, matched on column TK, with the same capability set as the RndvComp
        ''' validator (decimal ids only), though its members are declared in a different order.
        ''' </summary>
        Private Class RndvTkVersionValidator
            Inherits VersionValidatorBase(Of Global.RnD.Model.EF.RndvTk)

            Public Sub New(aMSession As ISession(Of Global.RnD.Model.EF.RnDConnection))
                MyBase.New(aMSession)
            End Sub

            Protected Overrides ReadOnly Property ContextBasedIdIsSupported As Boolean
                Get
                    Return False
                End Get
            End Property

            Protected Overrides ReadOnly Property DecimalBasedIdIsSupported As Boolean
                Get
                    Return True
                End Get
            End Property

            Protected Overrides ReadOnly Property StringBasedIdIsSupported As Boolean
                Get
                    Return False
                End Get
            End Property

            ''' <summary>
            ''' Nullable and both context overloads throw NotImplementedException, so lookups for
            ''' this entity must go through the decimal overload below.
            ''' </summary>
            Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Nullable(Of Decimal)) As Expression(Of Func(Of Global.RnD.Model.EF.RndvTk, Boolean))
                Throw New NotImplementedException()
            End Function

            ''' <summary>
            ''' For aId = 3 the filter keeps only rows whose TK equals 3.
            ''' </summary>
            Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Decimal) As Expression(Of Func(Of Global.RnD.Model.EF.RndvTk, Boolean))
                Return Function(x) x.TK = aId
            End Function

            Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Decimal, aContextId As Decimal) As Expression(Of Func(Of Global.RnD.Model.EF.RndvTk, Boolean))
                Throw New NotImplementedException()
            End Function

            Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Decimal, aContextId As Decimal, aContextKey1 As String, aContextKey2 As String, aContextKey3 As String, aContextKey4 As String, aContextKey5 As String) As Expression(Of Func(Of Global.RnD.Model.EF.RndvTk, Boolean))
                Throw New NotImplementedException()
            End Function
        End Class

#End Region

#End Region

        ''' <summary>
        ''' Contract for version lookups: the next free version number for an id or for a parameter
        ''' profile keyed by a context and five strings, and the active version for an id given a
        ''' preferred version.
        ''' </summary>
        Private Interface IVersionValidator

            Function GetNextPossibleVersion(aId As Decimal) As Decimal
            Function GetNextPossibleVersionForParameterProfile(aId As Decimal, aContext As Decimal, aKey1 As String, aKey2 As String, aKey3 As String, aKey4 As String, aKey5 As String) As Decimal
            ''' <summary>
            ''' Only this overload exposes aGetDefaultValue, defaulting to False, and
            ''' aIncludeEditingVersion, defaulting to True; the nullable-id overload below takes no
            ''' extra options beyond the behavior.
            ''' </summary>
            Function GetActiveVersion(aId As Decimal, aPreferredVersion As Decimal, Optional aValidationBehavior As VersionValidatorBehavior = VersionValidatorBehavior.RaiseErrorIfNoActiveItemFound, Optional aGetDefaultValue As Boolean = False, Optional aIncludeEditingVersion As Boolean = True) As ObjectVersion
            Function GetActiveVersion(aId As Nullable(Of Decimal), aPreferredVersion As Decimal, Optional aValidationBehavior As VersionValidatorBehavior = VersionValidatorBehavior.RaiseErrorIfNoActiveItemFound) As ObjectVersion
            ''' <summary>
            ''' These two overloads add a preferred id, and the first of them also adds five context
            ''' keys, mirroring the parameter-profile lookup above.
            ''' </summary>
            Function GetActiveVersion(aId As Decimal, aPreferredVersion As Decimal, aPreferredId As Decimal, aContextKey1 As String, aContextKey2 As String, aContextKey3 As String, aContextKey4 As String, aContextKey5 As String, Optional aValidationBehavior As VersionValidatorBehavior = VersionValidatorBehavior.RaiseErrorIfNoActiveItemFound) As ObjectVersion
            Function GetActiveVersion(aId As Decimal, aPreferredVersion As Decimal, aPreferredId As Decimal, Optional aValidationBehavior As VersionValidatorBehavior = VersionValidatorBehavior.RaiseErrorIfNoActiveItemFound) As ObjectVersion

        End Interface

    End Class

    ''' <summary>
    ''' Result of an active-version lookup: the version number, whether it is active, and the
    ''' context value it belongs to.
    ''' </summary>
    Public Class ObjectVersion

        ''' <summary>
        ''' A Friend constructor limits creation to code in this assembly, while the properties stay
        ''' publicly settable.
        ''' </summary>
        Friend Sub New()

        End Sub
        Public Property Version As Decimal
        Public Property IsActive As Boolean
        Public Property Context As Decimal

    End Class
    ''' <summary>
    ''' Carries a code-mask outcome as public mutable fields rather than properties, so any holder
    ''' can change them directly.
    ''' </summary>
    Public Class CodeMaskDetails
        Public codeMaskType As CodeMaskType
        Public codeMask As String
        Public logHistory As Boolean
        Public codeMaskSucceded As Boolean
    End Class

End Namespace
