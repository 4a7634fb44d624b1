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

        ''' <summary>
        ''' Stamps the time the planned object (a request or sample template) was last scheduled.
        ''' The callers hand in the record's own access right, so the stamp does not depend on the
        ''' user's rights.
        ''' </summary>
        Friend Sub UpdateLastScheduled(Of TObject, TDto)(aEntity As Global.RnD.Common.Interfaces.IPlannableEntity, aLastScheduled As DateTimeOffset?, aAccessRight As Global.RnD.Common.Enums.AccessRight)
            aEntity.LAST_SCHED = aLastScheduled
        End Sub
    End Class
End Namespace
