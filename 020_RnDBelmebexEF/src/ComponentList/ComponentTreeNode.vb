' Holds one node of a component tree, pairing a ComponentFullDTO with its child nodes and placing
' group nodes ahead of the other children.
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model

Namespace ComponentList
  Public Class ComponentTreeNode


    Private mGroupIndex As Integer = -1
    Private mForceAsRoot As Boolean = False

    Public Sub New()
      Me.Childs = New List(Of ComponentTreeNode)
    End Sub

    Public Sub New(aData As ComponentFullDTO, Optional aForceAsRoot As Boolean = False, Optional aIsGroup As Boolean = False)
      Me.Data = aData
      mForceAsRoot = aForceAsRoot
      _IsGroup = aIsGroup
      Me.Childs = New List(Of ComponentTreeNode)
    End Sub
    Public Property Data As ComponentFullDTO
    Public Property Childs As List(Of ComponentTreeNode)

    Public ReadOnly Property IsGroup As Boolean = False

    Public ReadOnly Property IsRoot As Boolean
      Get
        Return mForceAsRoot OrElse (Me.Data Is Nothing)
      End Get
    End Property

    ''' <summary>
    ''' mGroupIndex starts at -1, so groups land at positions 0, 1, 2 in call order: children [A, B]
    ''' become [G1, A, B], then [G1, G2, A, B].
    ''' </summary>
    Public Sub AddGroup(aGroup As ComponentTreeNode)
      mGroupIndex += 1
      Childs.Insert(mGroupIndex, aGroup)
    End Sub

    ''' <summary>
    ''' Recurses through all descendants, replacing their allergen lists with new empty ones. A node
    ''' without Data is skipped, but its children are still cleared.
    ''' </summary>
    Public Sub ClearAllergens()
      If Data IsNot Nothing Then
        Data.Allergens = New List(Of AllergenDTO)
        Data.DirectAllergens = New List(Of AllergenDTO)
      End If

      For Each lChild As ComponentTreeNode In Childs
        lChild.ClearAllergens()
      Next
    End Sub

  End Class
End Namespace
