' Wraps a single plate-well DTO. Style, Icon and WellType have setters that write straight into
' InternalDTO, so anyone holding the same DTO object sees the change. RowNo and ColumnNo are
' read-only, so this wrapper cannot move a well to another position.
Imports RnD.API
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common

Namespace Model
    Public Class PlateWell
        Inherits BaseCustomisationObject(Of PlateWellDto)
        Implements IPlateWell


        Public Sub New(aPlateWell As PlateWellDto, aApi As IAPI)
            MyBase.New(aPlateWell, aApi)
        End Sub


        ''' <summary>
        ''' The setter does no validation, and whatever string is assigned, Nothing included, is
        ''' stored as given.
        ''' </summary>
        Public Property Style As String Implements IPlateWell.Style
            Get
                Return InternalDTO.Style
            End Get
            Set
                InternalDTO.Style = Value
            End Set
        End Property

        Public Property Icon As String Implements IPlateWell.Icon
            Get
                Return InternalDTO.Icon
            End Get
            Set
                InternalDTO.Icon = Value
            End Set
        End Property

        Public ReadOnly Property RowNo As Decimal Implements IPlateWell.RowNo
            Get
                Return InternalDTO.RowNo
            End Get
        End Property

        Public ReadOnly Property ColumnNo As Decimal Implements IPlateWell.ColumnNo
            Get
                Return InternalDTO.ColumnNo
            End Get
        End Property

        ''' <summary>
        ''' WellType is a Decimal code stored on set without any range or membership check.
        ''' </summary>
        Public Property WellType As Decimal Implements IPlateWell.WellType
            Get
                Return InternalDTO.WellType
            End Get
            Set
                InternalDTO.WellType = value
            End Set
        End Property

        Friend Overrides Sub CommitChanges()
            Throw New NotImplementedException()
        End Sub
    End Class
End Namespace
