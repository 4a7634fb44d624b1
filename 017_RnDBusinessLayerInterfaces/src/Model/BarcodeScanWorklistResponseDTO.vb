' Response type that adds a list of method headers to what MessageInformation carries, storing the
' assigned list reference as given.
Imports RnD.Common.Model

Namespace Model
    Public Class BarcodeScanWorklistResponseDTO
        Inherits MessageInformation



        Private _Methods As List(Of MethodHeaderDTO)
        Public Property Methods As List(Of MethodHeaderDTO)
            Get
                Return _Methods
            End Get
            Set(value As List(Of MethodHeaderDTO))
                _Methods = value
            End Set
        End Property
    End Class
End Namespace
