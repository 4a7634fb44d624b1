' Stores a Name/Value pair belonging to a RndvSpreadSheetCo, linked by SS_ID and the
' RndvSpreadSheet navigation.
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Partial Public Class RndvSpreadSheetCoName
    Inherits BaseEntity
    Implements Common.IEntity
    Implements ISpreadSheetName

    Public Property SS_ID As Decimal Implements ISpreadSheetName.SS_ID

    ''' <summary>
    ''' The EntityKey attribute gives Name the value 2; SS_ID carries no such attribute in this
    ''' class.
    ''' </summary>
    <EntityKey(2)>
    Public Property Name As String Implements ISpreadSheetName.Name
    Public Property Value As String Implements ISpreadSheetName.Value

    Public Overridable Property RndvSpreadSheet As RndvSpreadSheetCo
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
