' Describes one calendar day from RND.RNDV_WEEK_NR with its weekday, week and year numbers and two
' optional counts, and hands text formatting to RnDConnection.GetStringFunction.
Imports RnD.Model.EF.Attributes


''' <summary>
''' Represents the entity-type RndvWeekNr which maps to the view/table-type RND.RNDV_WEEK_NR
''' </summary>
Public Class RndvWeekNr
    Inherits BaseEntity
    Implements Common.IEntity
#Region "Columns"

    ''' <summary>
    ''' DAY_OF_YEAR is the sole key, so each date identifies one row.
    ''' </summary>
    <EntityKey(1)>
    Public Property DAY_OF_YEAR As Date

    Public Property DAY_OF_WEEK As Decimal

    Public Property WEEK_NR As Decimal

    Public Property YEAR_NR As Decimal

    Public Property DAY_CNT As Nullable(Of Decimal)

    Public Property WEEK_CNT As Nullable(Of Decimal)

#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
