Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF


Namespace ObjectPlanner
    Public Class ObjectPlanner
        Inherits BusinessObject

#Region "Members declaration"
        ''' <summary>
        ''' One logger is shared by all instances.
        ''' </summary>
        Private Shared ReadOnly Log As LorriVio.Logger.ILog = LorriVio.Logger.LogManager.GetLogger(GetType(ObjectPlanner))

#End Region

#Region "Constructor"
        ''' <summary>
        ''' Friend, so only code in this assembly can create a planner.
        ''' </summary>
        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)

        End Sub

#End Region
    End Class
End Namespace
