' Wraps one plate-row DTO, whose Cells are turned into a string-keyed map of IPlateWell wrappers
' by WrapperConverter.GetCells, using the shared API.
Imports RnD.API
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common

Namespace Model
    Public Class PlateDetailsRow
        Inherits BaseCustomisationObject(Of PlateDetailsRowDTO)
        Implements IPlateDetailsRow

        Public Sub New(aPlateDetailsRow As PlateDetailsRowDTO, aApi As IAPI)
            MyBase.New(aPlateDetailsRow, aApi)
        End Sub

        Friend Overrides Sub CommitChanges()
            Throw New NotImplementedException()
        End Sub

        ''' <summary>
        ''' The converter runs on every read of Cells, and no result is kept on this object.
        ''' </summary>
        Public ReadOnly Property Cells As Dictionary(Of String, IPlateWell) Implements IPlateDetailsRow.Cells
            Get
                Return Utilities.WrapperConverter.GetCells(InternalDTO.Cells, API)
            End Get
        End Property
    End Class
End Namespace
