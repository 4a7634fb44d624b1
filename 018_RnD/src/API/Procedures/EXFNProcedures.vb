' Passes integration response objects on to the Integration service of the business object factory
' given to the base Procedure, adding no logic of its own. NotifyCommand hands the response on and
' reports nothing back. CallCommand returns the Boolean that SendEXFNResponse produces.
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.Common.Model
Imports RnD.API.Utilities
Imports RnD.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Services.IntegrationQueueDispatcher
Imports RnD.Common.Enums

Namespace API.Procedures
    Friend Class EXFNProcedures
        Inherits Procedure
        Implements IEXFNProcedures

        Public Sub New(aBusinessFactorySession As BusinessObjectFactory)
            MyBase.New(aBusinessFactorySession)
        End Sub

        Public Sub NotifyCommand(aIntegResponseObj As IntegrationResponseObject) Implements IEXFNProcedures.NotifyCommand
            BusinessObjectFactory.Integration.ResponseList(aIntegResponseObj)
        End Sub

        Public Function CallCommand(aIntegResponseObj As IntegrationResponseObject) As Boolean Implements IEXFNProcedures.CallCommand
            Return BusinessObjectFactory.Integration.SendEXFNResponse(aIntegResponseObj)
        End Function
    End Class
End Namespace
