' Concrete subclass that lets the abstract QueryReaderHelper be instantiated, adding only a
' constructor.
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.QueryObject
Imports RnD.Model.EF

Namespace QueryObject
    Public Class ESqlQueryReaderHelper
        Inherits QueryReaderHelper

        Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(ESqlQueryReaderHelper))

        ''' <summary>
        ''' Friend, so only this assembly creates instances; every argument goes unchanged to the
        ''' base constructor, which stores them.
        ''' </summary>
        Friend Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aQuery As String,
                       Optional ByVal aSqlQueryMethod As SqlQueryMethods = Nothing, Optional ByVal aContext As RnD.BusinessLayer.Interfaces.Model.Interfaces.IHasInfocardsAndAttributes = Nothing)
            MyBase.New(aSession, aQuery, aSqlQueryMethod, aContext)
        End Sub

    End Class
End Namespace
