' Exception for a failed conversion between two units. Its message is the same fixed text for
' every instance. The unit names, set once in the constructor, are available only through FromUnit
' and ToUnit.
Namespace Exceptions
    Public Class UnitConversionException
        Inherits Exception

        Private mFromUnit As String
        Private mToUnit As String

        Public Sub New(ByVal aFromUnit As String, ByVal aToUnit As String)
            MyBase.New("BomExpCannotConvertUnit")
            mFromUnit = aFromUnit
            mToUnit = aToUnit
        End Sub

        Public ReadOnly Property FromUnit As String
            Get
                Return mFromUnit
            End Get
        End Property

        Public ReadOnly Property ToUnit As String
            Get
                Return mToUnit
            End Get
        End Property
    End Class
End Namespace
