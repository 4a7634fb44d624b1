' Converts numbers between measurement units using the unit rows exposed by the session context.
' Both methods first pass the unit names through a UnitPropertyHandler. They then look up each
' translated name in RndvUnit and require the two rows to share the same UNIT_TP. Convert scales
' the value by the rows' conversion factors and throws ConversionException on unknown or
' mismatched units. CanConvert answers the same question as a Boolean and never throws.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Converters
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Customizations.Interfaces
Imports RnD.Model.EF

Namespace Common

    Public Class UnitConverter
        Inherits BusinessObject
        Implements IUnitConverter

        ''' <summary>
        ''' Costruttore
        ''' </summary>
        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Friend Function Convert(ByVal aFromUnit As String, _
                                     ByVal aNumberToConvert As Double, _
                                     ByVal aToUnit As String _
                                     ) As Double Implements IUnitConverter.Convert

            Dim unitHandler As New Unit.UnitPropertyHandler(Session)

            ' If either unit is null or empty, the value is returned unchanged, with no
            ' translation, lookup or type check.
            If (String.IsNullOrEmpty(aFromUnit) OrElse String.IsNullOrEmpty(aToUnit)) Then Return aNumberToConvert

            Dim ToUnit = unitHandler.GetTranslatedUnit(aToUnit)
            Dim fromUnit = unitHandler.GetTranslatedUnit(aFromUnit)

            Dim fromU = Session.Context.RndvUnit.FirstOrDefault(Function(x) x.UNIT.Equals(fromUnit))
            Dim toU = Session.Context.RndvUnit.FirstOrDefault(Function(x) x.UNIT.Equals(ToUnit))

            If fromU Is Nothing Then
                fromU = Session.Context.RndvUnit.FirstOrDefault(Function(x) x.UNIT.Equals(fromUnit))
                If fromU Is Nothing Then
                    Throw New ConversionException(String.Format(GetTranslatedException("NotValidUnit"), aFromUnit))
                End If
            End If

            If toU Is Nothing Then Throw New ConversionException(String.Format(GetTranslatedException("NotValidUnit"), aToUnit))
            ' Units whose UNIT_TP values differ cannot be converted, and the error message names
            ' both of the caller's unit strings.
            If Not fromU.UNIT_TP.Equals(toU.UNIT_TP) Then Throw New ConversionException(String.Format(GetTranslatedException("UnitNotSameType"), aFromUnit, aToUnit))

            ' The value is multiplied by the ratio of the two factors. For example, with
            ' CONV_FACTOR 0.001 for the source and 1 for the target, 2500 becomes 2500 * 0.001 / 1
            ' = 2.5.
            Convert = aNumberToConvert * fromU.CONV_FACTOR / toU.CONV_FACTOR

        End Function

        Friend Function CanConvert(ByVal aFromUnit As String, _
                                    ByVal aToUnit As String) As Boolean Implements IUnitConverter.CanConvert
            Dim unitHandler As New Unit.UnitPropertyHandler(Session)
            Dim ToUnit = unitHandler.GetTranslatedUnit(aToUnit)
            Dim fromUnit = unitHandler.GetTranslatedUnit(aFromUnit)

            ' Identical translated names count as convertible even when RndvUnit has no matching
            ' row.
            If fromUnit = ToUnit Then Return True

            Dim fromU = Session.Context.RndvUnit.FirstOrDefault(Function(x) x.UNIT.Equals(fromUnit))
            Dim toU = Session.Context.RndvUnit.FirstOrDefault(Function(x) x.UNIT.Equals(ToUnit))

            ' An unknown unit on either side or a type mismatch returns False instead of throwing.
            If fromU Is Nothing OrElse toU Is Nothing OrElse Not fromU.UNIT_TP.Equals(toU.UNIT_TP) Then
                Return False
            Else
                Return True
            End If

        End Function


    End Class


End Namespace
