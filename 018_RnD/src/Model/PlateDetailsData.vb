' Exposes a plate's rows by converting the wrapped DTO's Rows into IPlateDetailsRow wrappers
' through WrapperConverter.GetRows, passing the same API this object was built with.
Imports RnD.API
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common

Namespace Model
    Public Class PlateDetailsData
        Inherits BaseCustomisationObject(Of PlateDetailsDataDTO)
        Implements IPlateDetailsData

        Public Sub New(aPlateDetails As PlateDetailsDataDTO, aApi As IAPI)
            MyBase.New(aPlateDetails, aApi)
        End Sub

        ''' <summary>
        ''' Each read calls GetRows again on InternalDTO.Rows, and nothing is cached on this object.
        ''' </summary>
        Public ReadOnly Property Rows As List(Of IPlateDetailsRow) Implements IPlateDetailsData.Rows
            Get
                Return Utilities.WrapperConverter.GetRows(InternalDTO.Rows, API)
            End Get
        End Property

        Friend Overrides Sub CommitChanges()
            Throw New NotImplementedException()
        End Sub
    End Class
End Namespace
