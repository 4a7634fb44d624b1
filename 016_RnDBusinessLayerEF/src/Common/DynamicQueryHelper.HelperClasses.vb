' Nested helpers for DynamicQueryHelper that order scanned values, trim generated text and carry
' filter pieces. The comparer ranks decimals by where they sit in a caller-supplied list rather
' than by numeric value. The text helper accumulates output in a shared builder and cuts it back
' at its last comma. The delegate type turns one scanned element into a filter expression over an
' entity type.
Imports System.Collections.Concurrent
Imports System.Data.Entity
Imports System.Data.Entity.Core.Objects
Imports System.Dynamic
Imports System.Linq.Expressions
Imports System.Text
Imports RnD.BusinessLayer.Core.Validation.BusinessHandler
Imports RnD.BusinessLayer.EF.Criteria
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Task.Expression
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Criteria
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.DataLayer.EF.Repository.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.Attributes

Namespace Common

    Partial Public Class DynamicQueryHelper

        Partial Private Class BarcodeScanOrderComparer
            Implements IComparer(Of Decimal)
            Public Sub New(customOrder As List(Of Decimal))
                Me.customOrder = customOrder
            End Sub
            Public Function Compare(left As Decimal, right As Decimal) As Integer Implements IComparer(Of Decimal).Compare
                ' IndexOf gives -1 for a value missing from the list, so unlisted values sort
                ' before every listed one and tie with each other; with order {5, 2}, Compare(2,
                ' 5) returns 1.
                Dim indexLeft = customOrder.IndexOf(left)
                Dim indexRight = customOrder.IndexOf(right)

                If indexLeft < indexRight Then
                    Return -1
                End If
                If indexLeft = indexRight Then
                    Return 0
                End If
                Return 1

            End Function
        End Class

        Private Class StringBuilderHelper
            Friend ReadOnly sb As New StringBuilder()
            Friend HasCase As Boolean = False

            ''' <summary>
            ''' Cuts the builder itself from its last comma through the end, so "a,b," becomes
            ''' "a,b"; without a comma it stays unchanged.
            ''' </summary>
            Friend Function GetStringUntilLastComma() As String
                Dim length = sb.Length
                For i As Integer = length - 1 To 0 Step -1
                    If sb(i) = ","c Then
                        sb.Remove(i, length - i)
                        Exit For
                    End If
                Next
                Return sb.ToString()
            End Function

        End Class

        Private Class FilterObject

            Public ComputedFromClause As String
            Public Filter As StringBuilder
            Friend WhereFilter As String

        End Class

        ''' <summary>
        ''' Builds a predicate over T that matches a single scanned argument.
        ''' </summary>
        Friend Delegate Function FindSingleElementById(Of T, TArgumentType)(aScannedElement As TArgumentType) As Expression(Of Func(Of T, Boolean))

    End Class

End Namespace
