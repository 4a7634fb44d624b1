Imports System.Reflection
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF
Imports Xunit

Public Class Part020SpecificationTests

    Private Shared Function Transition(aFrom As Decimal, aTo As Decimal, aToModify As AllowModify) As RndvLcTr
        Return New RndvLcTr With {.SS_FROM = aFrom, .SS_TO = aTo, .StatusToDef = New RndvSs With {.SS = aTo, .ALLOW_MODIFY = aToModify}}
    End Function

    ''' <summary>
    ''' A lifecycle with a cycle (1 -> 2 -> 1) whose modifiable status (3) is reached from 2 after
    ''' the way back to 1: status 1 can reach a modifiable status, the first time and the next.
    ''' </summary>
    <Fact>
    Public Sub StatusOnACycleStaysAbleToReachAModifiableStatus()
        Dim lTransitions = New List(Of RndvLcTr) From {
            Transition(1, 2, AllowModify.No), Transition(2, 1, AllowModify.No), Transition(2, 3, AllowModify.Yes)}
        Dim lSpecification As New Belmebex.EF.Specification.Specification(Nothing)
        Dim lProcess = GetType(Belmebex.EF.Specification.Specification).GetMethod("ProcessTransitions", BindingFlags.Instance Or BindingFlags.NonPublic)

        For Each lRun In {1, 2}
            Assert.True(DirectCast(lProcess.Invoke(lSpecification, New Object() {5D, 1D, 1D, lTransitions, New List(Of KeyValuePair(Of Decimal, Decimal))}), Boolean))
        Next
    End Sub

    ''' <summary>
    ''' Assigning specification 10 unversioned to its own version 2 is a self-link, whichever
    ''' version the row found for 10 has.
    ''' </summary>
    <Fact>
    Public Sub UnversionedLinkToItselfIsASelfLink()
        Dim lIsSameSpec = GetType(Belmebex.EF.Specification.Specification).GetMethod("IsSameSpec", BindingFlags.Static Or BindingFlags.NonPublic)

        Assert.True(DirectCast(lIsSameSpec.Invoke(Nothing, New Object() {10D, 2D, New GenericDTOKeys With {.ID = 10, .Version = -1}, New RndvSp With {.SP = 10, .SP_VERSION = 1}}), Boolean))
    End Sub

End Class
