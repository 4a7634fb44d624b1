Imports RnD.BusinessLayer.EF.Factory
Imports RnD.Common.Interfaces
Imports RnD.Model.EF

Namespace API
    ''' <summary>
    ''' The API with raw access to the session's database context and to the id sequences. Both go
    ''' through the business object factory that it is created with.
    ''' </summary>
    Public Class AdvancedAPI
        Inherits API
        Implements IAdvancedAPI

        Public Sub New(aBusinessObjectFactory As BusinessObjectFactory)
            MyBase.New(aBusinessObjectFactory)
        End Sub

        Public Function GetSequence(Of T As IHasSequence)() As Decimal Implements IAdvancedAPI.GetSequence
            Return BusinessObjectFactory.SequenceGenerator.GetSequence(Of T)()
        End Function

        Public ReadOnly Property DatabaseContext As RnDConnection Implements IAdvancedAPI.DatabaseContext
            Get
                Return BusinessObjectFactory.GenericFactorySession.Context
            End Get
        End Property
    End Class
End Namespace
