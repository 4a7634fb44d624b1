Imports System.ComponentModel
Imports RnD.Common.Interfaces.Language

Namespace Model
''' <summary>
'''  Interface for customization model classes Info-Field,Info-Card,Attribute
''' </summary>
Public Interface IInfoCard
  Inherits IStandardCustomizationObject, IAttributeHolder, IHasLanguage, ILifecycleObject, ILogHistory

  Property DisplayTitle As String

  Property InfoCardClass As String

  ''' <summary>
  ''' ID and NodeNumber together, after the parent's primary keys, form the key that locates this
  ''' card's entity.
  ''' </summary>
  ReadOnly Property ID As Decimal?
  ReadOnly Property NodeNumber As Decimal?

  ''' <summary>
  ''' Fields are loaded the first time they are read if the card's data holds none, and the same
  ''' collection is returned after that.
  ''' </summary>
  ReadOnly Property InfoFields As IReadOnlyCollection(Of IInfoField)
#Region "Warning! Implementing Archived Interfaces with members decorated with the Obsolete attribute can lead to unexpected behavior."
  ''' <summary>
  ''' Allows the user to group any objects into "folders".
  ''' </summary>
  <Obsolete("Feature no longer used", False)>
  ReadOnly Property ParentId As Decimal?
  ''' <summary>
  ''' Position on specification screen - X
  ''' </summary>
  <Obsolete("Feature no longer used", False)>
  Property WindowSizeX As Decimal
  ''' <summary>
  ''' Position on specification screen - Y
  ''' </summary>
  <Obsolete("Feature no longer used", False)>
  Property WindowSizeY As Decimal
#End Region
End Interface
End Namespace
