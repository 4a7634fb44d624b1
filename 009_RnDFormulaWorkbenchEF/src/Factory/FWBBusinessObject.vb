Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.FWB.Formulation
Imports RnD.Common.Enums
Imports RnD.Model.EF

Namespace Factory

    ''' <summary>
    ''' The base of every formula workbench business object: a business object of the session that
    ''' also knows its object type (for the default history logging of the rows it inserts) and the
    ''' quantity calculator of the formulation it works on.
    ''' </summary>
    Public MustInherit Class FWBBusinessObject
        Inherits BusinessObject

        Private mQuantityCalculator As IFormulationQuantityCalculations

        Public Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' The object type code (the description of its ObjectType value) of the derived object.
        ''' </summary>
        Protected Overridable Property ObjectTypeAbbreviation As String

        ''' <summary>
        ''' Created on first use from this object's session, then kept, so every material handed the
        ''' calculator by this object shares it.
        ''' </summary>
        Protected ReadOnly Property QuantityCalculator As IFormulationQuantityCalculations
            Get
                If mQuantityCalculator Is Nothing Then
                    mQuantityCalculator = New Formulation.FormulationQuantityCalculations(Session)
                End If
                Return mQuantityCalculator
            End Get
        End Property

        ''' <summary>
        ''' The history logging set on the object definition of this object's type; new rows start
        ''' with it.
        ''' </summary>
        Protected Function DefaultLogHs() As NullableBool
#Disable Warning BC40008 ' OBJECT_STR is the mapped column of the object type code
            Return (From lDef In Session.Context.RndvObjects
                    Where lDef.OBJECT_STR = ObjectTypeAbbreviation
                    Select lDef.LOG_HS).FirstOrDefault()
#Enable Warning BC40008
        End Function

    End Class

End Namespace
