' Collects the outcome of saving a batch of items: the items that could not be saved and the
' results produced. It also reports whether everything was saved and joins the failures' error
' messages into one text.
Imports RnD.BusinessLayer.EF.Stubs.Interfaces

Namespace Common
  Public Class SaveResult(Of TType As ISavableStub, TResult)

    Public Sub New()
      UnsavedItems = New List(Of TType)()
      Results = New List(Of TResult)()
    End Sub

    Public Property UnsavedItems As IEnumerable(Of TType)

    Public ReadOnly Property IsCompletelySaved() As Boolean
      Get
        ' A null or empty list both count as completely saved.
        Return UnsavedItems Is Nothing OrElse UnsavedItems.Any = False
      End Get
    End Property

    Public ReadOnly Property ExceptionMessage() As String
      Get
        ' Appends each unsaved item's error message followed by CRLF; no unsaved items gives an
        ' empty string.
        Return Me.UnsavedItems.Aggregate(String.Empty, Function(aCurrent, aUnsavedItem) aCurrent + aUnsavedItem.ErrorContainer.ErrorMessage & vbCrLf)
      End Get
    End Property

    Public Property Results As IEnumerable(Of TResult)
  End Class
End Namespace
