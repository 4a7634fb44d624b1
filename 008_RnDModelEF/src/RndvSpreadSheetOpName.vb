' Maps one named value (Name, Value) of a spreadsheet identified by SS_ID, exposes it through
' ISpreadSheetName and links back to its RndvSpreadSheetOp through an overridable navigation
' property.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Public Class RndvSpreadSheetOpName : Inherits BaseEntity : Implements IEntity, ISpreadSheetName

    Public Overloads Property SS_ID As [Decimal] Implements ISpreadSheetName.Ss_Id

    <EntityKey(2)>
    Public Property Name As String Implements ISpreadSheetName.Name

    Public Property Value As String Implements ISpreadSheetName.VALUE
    Public Overridable Property RndvSpreadSheet As RndvSpreadSheetOp

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
