' Provides the key types and equality comparers that decide when two cached atom objects count as
' the same entry, so hash-based collections in ThreadSafeCache can match keys by their values. One
' comparer matches configurational object identifiers on Id and Version. The other matches
' parameter profile keys on Id, Version, Context and five context key strings.
Option Strict On
Option Explicit On
Option Infer Off

Imports AutoMapper
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF.Common.Extensions
Imports RnD.BusinessLayer.EF.Constants
Imports RnD.BusinessLayer.EF.Security.Common
Imports RnD.BusinessLayer.EF.Data.ParamProfiles
Imports Ninject
Imports System.Collections.Concurrent

Namespace Common


    Partial Public NotInheritable Class ThreadSafeCache

#Region "Atom object caching"


        ''' <summary>
        ''' Two identifiers are equal when both Id and Version match. Any other members of the
        ''' identifier play no part in the comparison.
        ''' </summary>
        Private Class ConfigurationalObjectIdentifierComparer
            Implements IEqualityComparer(Of ConfigurationalObjectIdentifier)

            Public Overloads Function Equals(ByVal x As ConfigurationalObjectIdentifier, ByVal y As ConfigurationalObjectIdentifier) As Boolean _
                Implements IEqualityComparer(Of ConfigurationalObjectIdentifier).Equals
                If x.Id <> y.Id OrElse x.Version <> y.Version Then
                    Return False
                End If
                Return True
            End Function

            Public Overloads Function GetHashCode(obj As ConfigurationalObjectIdentifier) As Integer _
                Implements IEqualityComparer(Of ConfigurationalObjectIdentifier).GetHashCode
                ' Builds the hash from the same two fields that Equals compares, so matching Id
                ' and Version give the same text to hash. For example, Id 5 and Version 2 hash the
                ' text "5, 2".
                Return String.Format(CustomConstants.Culture, "{0}, {1}", obj.Id, obj.Version).GetHashCode()
            End Function
        End Class

        ''' <summary>
        ''' Value key for a parameter profile lookup. Every field is set once through the
        ''' constructor.
        ''' </summary>
        Private Class ParameterProfileIdentifier
            Property Id As Decimal
            Property Version As Decimal
            Property Context As Decimal
            Property ContextKey1 As String
            Property ContextKey2 As String
            Property ContextKey3 As String
            Property ContextKey4 As String
            Property ContextKey5 As String

            Sub New(aId As Decimal,
                    aVersion As Decimal,
                    aContext As Decimal,
                    aContextKey1 As String,
                    aContextKey2 As String,
                    aContextKey3 As String,
                    aContextKey4 As String,
                    aContextKey5 As String)
                Id = aId
                Version = aVersion
                Context = aContext
                ContextKey1 = aContextKey1
                ContextKey2 = aContextKey2
                ContextKey3 = aContextKey3
                ContextKey4 = aContextKey4
                ContextKey5 = aContextKey5
            End Sub
        End Class

        Private Class ParameterProfileComparer
            Implements IEqualityComparer(Of ParameterProfileIdentifier)


            Public Overloads Function Equals(ByVal x As ParameterProfileIdentifier, ByVal y As ParameterProfileIdentifier) As Boolean _
                Implements IEqualityComparer(Of ParameterProfileIdentifier).Equals
                ' All eight fields must match. String.Compare here is case-sensitive and uses the
                ' current culture. Two Nothing keys compare as equal, while Nothing sorts before
                ' any string, including an empty one, so a missing key matches only another
                ' missing key.
                If x.Id <> y.Id OrElse
                   x.Version <> y.Version OrElse
                   x.Context <> y.Context OrElse
                   String.Compare(x.ContextKey1, y.ContextKey1) <> 0 OrElse
                   String.Compare(x.ContextKey2, y.ContextKey2) <> 0 OrElse
                   String.Compare(x.ContextKey3, y.ContextKey3) <> 0 OrElse
                   String.Compare(x.ContextKey4, y.ContextKey4) <> 0 OrElse
                   String.Compare(x.ContextKey5, y.ContextKey5) <> 0 Then
                    Return False
                End If
                Return True
            End Function

            Public Overloads Function GetHashCode(obj As ParameterProfileIdentifier) As Integer _
               Implements IEqualityComparer(Of ParameterProfileIdentifier).GetHashCode
                Return obj.ToString().GetHashCode()
            End Function
        End Class

#End Region

    End Class




End Namespace
