' Exposes the factory's UnitConverter service through the procedure interface, passing unit names
' and values through unchanged.
Imports RnD.BusinessLayer.EF.Factory

Namespace API.Procedures
    Friend Class UnitConverterProcedures
        Inherits Procedure
        Implements IUnitConverterProcedures

        Public Sub New(aBusinessFactorySession As BusinessObjectFactory)
            MyBase.New(aBusinessFactorySession)
        End Sub

        Function Convert(aFromUnit As String, aNumberToConvert As Double, aToUnit As String) As Double Implements IUnitConverterProcedures.Convert
            Return BusinessObjectFactory.UnitConverter.Convert(aFromUnit, aNumberToConvert, aToUnit)
        End Function

        ''' <summary>
        ''' Lets a caller check that the two units can be converted before calling Convert with
        ''' them.
        ''' </summary>
        Function CanConvert(aFromUnit As String, aToUnit As String) As Boolean Implements IUnitConverterProcedures.CanConvert
            Return BusinessObjectFactory.UnitConverter.CanConvert(aFromUnit, aToUnit)
        End Function
    End Class
End Namespace
