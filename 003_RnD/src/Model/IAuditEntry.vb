Imports RnD.Common
Imports RnD.Model.BaseTypes

Namespace Model

''' <summary>
''' All members are settable. LogDate is a non-nullable DateTimeOffset, so it can never be Nothing;
''' Who is a Decimal user id, with WhoDescription for display.
''' </summary>
Public Interface IAuditEntry
    Inherits ICustomizationObjectWithParent
    ''' <summary>
    ''' The field that was changed
    ''' </summary>
    Property What As String

    ''' <summary>
    ''' The description of the field that was changed
    ''' </summary>
    Property WhatDescription As String

    ''' <summary>
    ''' The date of the changes
    ''' </summary>
    Property LogDate As DateTimeOffset
    ''' <summary>
    ''' The user that made the changes
    ''' </summary>
    Property Who As Decimal

    ''' <summary>
    ''' The description of the user that made the changes
    ''' </summary>
    Property WhoDescription As String

    ''' <summary>
    ''' The reason of the changes
    ''' </summary>
    Property Why As String
End Interface

End Namespace
