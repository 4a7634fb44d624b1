Imports RnD.BusinessLayer.Interfaces.Model
Imports System.Collections.Generic

Namespace InfoProfile
''' <summary>
''' Exposes the methods related to access rights for Scheme
''' </summary>
Public Interface IInfoProfileAccessRights

    ''' <summary>
    ''' Gets access rights information for a specific Scheme
    ''' </summary>
    ''' <param name="aId">The ID of a Scheme</param>
    ''' <param name="aVersion">The version of a Scheme</param>
    ''' <returns>Returns a list of AccessRightDTO for a Scheme, otherwise return nothing</returns>
    Function GetHeaders(aId As Decimal?, aVersion As Decimal?) As List(Of AccessRightDTO)


    ''' <summary>Saves the access rights: the new list against the old one.</summary>
    Sub Update(aNewAccessRights As List(Of AccessRightDTO), aOldAccessRights As List(Of AccessRightDTO), aId As Decimal?, aVersion As Decimal?)

End Interface

End Namespace
