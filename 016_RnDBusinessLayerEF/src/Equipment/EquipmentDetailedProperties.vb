' Reads and synchronizes the detail properties of one equipment version against the RndvEqDetails
' set of the session's context. GetDetailedProperties turns the matching rows into
' EquipmentProperty objects. Update takes the edited list and the list as first read, rejects
' duplicate names, and calls Save only when the two lists differ. Save pairs new with old entries,
' inserts or updates each new one, then deletes old ones left unpaired, stamping WHAT on every
' touched row. Changes stay in the context; no save is called here.
Imports System.Collections.Generic
Imports KellermanSoftware.CompareNetObjects
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Equipment
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Equipment
Public Class EquipmentDetailedProperties
    Inherits BusinessObject
    Implements IEquipmentDetailedProperties

    Private Shared Log As ILog = LogManager.GetLogger(GetType(EquipmentDetailedProperties))

    Friend Sub New(aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    ''' <summary>
    ''' The query is only built here and runs when the For Each below enumerates it.
    ''' </summary>
    Public Function GetDetailedProperties(aEquipmentId As Decimal?, aEquipmentVersion As Decimal?) As IEnumerable(Of EquipmentProperty) _
        Implements IEquipmentDetailedProperties.GetDetailedProperties
        Dim lEqProperties = Session.Context.RndvEqDetails _
                        .Where(Function(lEqDetails) _
                                  lEqDetails.EQ = aEquipmentId AndAlso lEqDetails.VERSION = aEquipmentVersion) _
                        .[Select](Function(lEqDetails) lEqDetails)


        Dim lEqPropertyList As New List(Of EquipmentProperty)
        For Each lEqDetails In lEqProperties
            ' PropertyType is Value whenever CHAR_NUM_VALUE is set, otherwise DateTime, even if
            ' DATE_VALUE is empty too; a row with CHAR_NUM_VALUE "5" and a date comes back as
            ' Value.
            Dim lProperty As New EquipmentProperty() With {.EQ = lEqDetails.EQ, .Version = lEqDetails.VERSION, _
              .PropertyName = lEqDetails.PROPERTY, .CharNumValue = lEqDetails.CHAR_NUM_VALUE, _
              .DateValue = lEqDetails.DATE_VALUE, .PropertyType = If(lEqDetails.CHAR_NUM_VALUE IsNot Nothing, EquipmentPropertyType.Value, EquipmentPropertyType.DateTime)}
            lEqPropertyList.Add(lProperty)
        Next

        Return lEqPropertyList
    End Function

    Public Sub Update(aNewProperties As List(Of EquipmentProperty), aOldProperties As List(Of EquipmentProperty))

        Dim lCompare As CompareLogic = CompareObjectsUtils.GetObjectComparer()
        ' Grouping is by PropertyName alone, ignoring EQ and Version, so two entries named "Speed"
        ' abort the update before any row is touched.
        Dim lDuplicates = aNewProperties.GroupBy(Function(x) x.PropertyName) _
            .Where(Function(x) x.Count > 1) _
         .SelectMany(Function(x) x)
        If lDuplicates.ToList().Count > 0 Then
            Log.ErrorFormat("Duplicate properties exist! Cannot update the equipment!")
            Throw New BusinessException(GetTranslatedException("EquipmentDuplicateProperty"))
        End If

        ' The comparer from CompareObjectsUtils decides equality; when it finds no difference the
        ' context is left unchanged.
        If lCompare.Compare(aNewProperties, aOldProperties).Differences.Any Then
            Save(aNewProperties, aOldProperties)
        End If
    End Sub

    Private Sub Save(aNewProperties As List(Of EquipmentProperty), aOldProperties As List(Of EquipmentProperty))
        For Each lProperty In aNewProperties
            ' Pairing needs EQ, Version and PropertyName to match, and both lists must carry
            ' values in EQ and Version because .Value is read.
            Dim lOldProperty = aOldProperties.FirstOrDefault(Function(aX) aX.EQ.Value = lProperty.EQ.Value AndAlso aX.Version.Value = lProperty.Version.Value AndAlso aX.PropertyName = lProperty.PropertyName)
            If lOldProperty IsNot Nothing Then
                ' Removing paired entries from the caller's list leaves only properties absent
                ' from the new list. For old {A,B} and new {A,C}, A is updated, C inserted and B
                ' deleted.
                aOldProperties.Remove(lOldProperty)
            End If

            AddOrUpdateProperty(lProperty, lOldProperty)
        Next

        RemoveProperties(aOldProperties)
    End Sub

    Private Sub AddOrUpdateProperty(aNewProperty As EquipmentProperty, lOldProperty As EquipmentProperty)
        Dim lEqDet = Session.Context.RndvEqDetails.Where(Function(lRndvEqDet) _
                                    lRndvEqDet.EQ = aNewProperty.EQ AndAlso
                                    lRndvEqDet.VERSION = aNewProperty.Version AndAlso
                                    lRndvEqDet.PROPERTY = aNewProperty.PropertyName) _
                        .[Select](Function(lRndvEqDet) lRndvEqDet).FirstOrDefault

        ' Insert or update is chosen from the row found in the context, not from whether an old
        ' entry was paired.
        If lEqDet Is Nothing Then
            InsertEquipmentDetails(aNewProperty)
        Else
            UpdateEquipmentDetails(aNewProperty)
        End If
    End Sub

    Private Sub InsertEquipmentDetails(aEquipmentProperty As EquipmentProperty)
        Dim lEqDetNew = New RndvEqDetails() With {.EQ = aEquipmentProperty.EQ.Value, .VERSION = aEquipmentProperty.Version.Value, _
              .PROPERTY = aEquipmentProperty.PropertyName, .DATE_VALUE = aEquipmentProperty.DateValue, _
              .CHAR_NUM_VALUE = aEquipmentProperty.CharNumValue}
        Session.Context.RndvEqDetails.Add(lEqDetNew)
        ' WHAT marks the row with the kind of change made to it.
        lEqDetNew.WHAT = What.INSERT_EQDET.ToString()
    End Sub

    Private Sub UpdateEquipmentDetails(aNewProperty As EquipmentProperty)
        ' Finds the same row that AddOrUpdateProperty already found, since this is only called
        ' when that lookup returned one.
        Dim lEqDet = Session.Context.RndvEqDetails.Where(Function(lRndvEqDet) _
                                                            lRndvEqDet.EQ = aNewProperty.EQ AndAlso
                                                            lRndvEqDet.VERSION = aNewProperty.Version AndAlso
                                                            lRndvEqDet.PROPERTY = aNewProperty.PropertyName) _
                                                        .[Select](Function(lRndvEqDet) lRndvEqDet).FirstOrDefault
        lEqDet.CHAR_NUM_VALUE = aNewProperty.CharNumValue
        lEqDet.DATE_VALUE = aNewProperty.DateValue
        lEqDet.WHAT = What.UPDATE_EQDET.ToString()
    End Sub

    Private Sub RemoveProperties(aOldProperties As List(Of EquipmentProperty))
        For Each aOldProp In aOldProperties
            Dim lEqDet As RndvEqDetails = Session.Context.RndvEqDetails.Where(Function(lRndvEqDet) _
                                                            lRndvEqDet.EQ = aOldProp.EQ AndAlso
                                                            lRndvEqDet.VERSION = aOldProp.Version AndAlso
                                                            lRndvEqDet.PROPERTY = aOldProp.PropertyName) _
                                                        .[Select](Function(lRndvEqDet) lRndvEqDet).FirstOrDefault
            ' Old properties with no row left in the context are skipped.
            If lEqDet IsNot Nothing Then
                Session.Context.RndvEqDetails.RemoveFast(Session.Context, lEqDet)
                ' WHAT is set on the entity after it has been passed to RemoveFast.
                lEqDet.WHAT = What.DELETE_EQDET.ToString()
            End If
        Next
    End Sub
End Class
End Namespace
