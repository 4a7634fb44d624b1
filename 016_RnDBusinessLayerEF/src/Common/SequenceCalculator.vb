Imports System.Collections.Generic
Imports PostSharp.Aspects
Imports RnD.BusinessLayer.Interfaces.Interfaces.Aspect
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces

Namespace Common

   Public Class SequenceCalculator

#Region " Methods "

      ''' <summary>
      ''' Verifies if sequence of the aItems is correctly assigned
      ''' </summary>
      ''' <param name="aItems"></param>
      ''' <param name="aAllElements">if true then the all aItems has to have assigned sequence</param>
      <MethodCompleteTracking>
      Friend Shared Sub VerifyAndUpdateSequences(ByVal aItems As IEnumerable(Of IDTOWithSequence), Optional aAllElements As Boolean = True)
         If (aItems Is Nothing) Then
            Return
         End If

         ' Min skips items whose Sequence is Nothing and gives Nothing when every item lacks one.
         ' aItems is enumerated twice here, so it must yield the same objects each time.
         Dim lFirstSequence As Decimal? = aItems.Min(Function(x) x.Sequence)

         If (Not lFirstSequence.HasValue OrElse Not aAllElements) Then
            lFirstSequence = 1
         End If

         ' Numbering follows enumeration order, not existing values. Sequences 3, Nothing, 5
         ' become 3, 4, 5.
         For Each lItem In aItems
            lItem.Sequence = lFirstSequence
            lFirstSequence = lFirstSequence + 1
         Next

      End Sub

      ''' <summary>
      ''' Verifies if position is correctly ordered.
      ''' </summary>
      ''' <param name="aItems"></param>
      ''' <param name="aAllElements">if true then the all aItems has to have assigned position</param>
      <MethodCompleteTracking>
      Friend Shared Sub VerifyAndUpdatePositions(ByVal aItems As IEnumerable(Of IDTOWithPositionAndSequence), Optional aAllElements As Boolean = True)
         If (aItems Is Nothing OrElse Not aItems.Any()) Then
            Return
         End If

         ' Positions always restart at 1, whatever values the items held.
         Dim LastPosition As Integer = 1
         For Each lItem In aItems
            lItem.Position = LastPosition
            LastPosition += 1
         Next

      End Sub


      <MethodCompleteTracking>
      Friend Shared Sub AssignSequenceToNewItems(aItems As IEnumerable(Of IDTOWithSequence))
         If (aItems Is Nothing) Then
            Return
         End If

         ' Max + 1 stays Nothing when no item has a sequence. Sequences 2, 7, Nothing give the new
         ' item 8.
         Dim lFirstSequence As Decimal? = aItems.Max(Function(x) x.Sequence) + 1
         If (Not lFirstSequence.HasValue) Then
            lFirstSequence = 1
         End If
         For Each lItem In aItems
            If (lItem.Sequence Is Nothing) Then
               lItem.Sequence = lFirstSequence
               lFirstSequence = lFirstSequence + 1
            End If
         Next
      End Sub

      <MethodCompleteTracking>
      Friend Shared Sub AssignPositionToNewItems(aItems As IEnumerable(Of IDTOWithPositionAndSequence))
         If (aItems Is Nothing) Then
            Return
         End If

         For Each lItem In aItems
            ' A position of 0 counts as unassigned. It takes the sequence, or 0 when the sequence
            ' is Nothing, so sequences should be assigned first.
            If (lItem.Position = 0) Then
               lItem.Position = lItem.Sequence.GetValueOrDefault()
            End If
         Next
      End Sub


      ''' <summary>
      ''' Verifies if sequences and order numbers are correctly assigned.
      ''' </summary>
      ''' <param name="aItems"></param>
      ''' <param name="aAllElements">If true then the all aItems has to have assigned sequence and order number.</param>
      <MethodCompleteTracking>
      Friend Shared Sub VerifyAndUpdateSequencesAndOrderNumbers(ByVal aItems As IEnumerable(Of IDTOWithSequenceAndOrderNumber), Optional aAllElements As Boolean = True)
         If (aItems IsNot Nothing) Then
            ' Sequences are renumbered first, then order numbers on their own from their own
            ' minimum.
            VerifyAndUpdateSequences(aItems, aAllElements)

            Dim lFirstOrderNumber As Decimal? = aItems.Min(Function(x) x.OrderNumber)

            If (Not lFirstOrderNumber.HasValue OrElse Not aAllElements) Then
               lFirstOrderNumber = 1
            End If

            For Each lItem In aItems
               lItem.OrderNumber = lFirstOrderNumber
               lFirstOrderNumber = lFirstOrderNumber + 1
            Next
         End If

      End Sub

#End Region

   End Class

End Namespace
