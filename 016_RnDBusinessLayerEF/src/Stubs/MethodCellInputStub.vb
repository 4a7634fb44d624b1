' Holds a method cell's data together with where its input comes from, adding input type, version,
' source, node and definition-version fields to the base method-cell stub. Because the
' constructors are Friend, only this assembly can create instances, either empty or by copying an
' existing method-cell stub.
Imports RnD.Common.Utils
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Utils.ExpressionHelpers
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.Interfaces

Namespace Stubs
''' <summary>
''' Stub class 
''' </summary>
Public Class MethodCellInputStub
    Inherits MethodCellStub
    Implements IBaseStub

#Region "Properties"

    Public Property InputType As RnD.Common.Enums.InputType

    Public Property InputVersion As Decimal

    Public Property InputParameterGroup As Decimal?

    Public Property InputParameter As Decimal?

    Public Property InputMethod As Decimal?

    Public Property InputParameterProfileVersion As Decimal?

    Public Property InputParameterDefinitionVersion As Decimal?

    Public Property InputMethodDefinitionVersion As Decimal?

    Public Property InputParameterGroupNode As Decimal?

    Public Property InputParameterNode As Decimal?

    Public Property InputMethodNode As Decimal?

    Public Property InputSource As String

    Public Property InputSourceVersion As Decimal?

    Public Property InputReanalysis As Decimal?

    Friend Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Copies the sample, parameter group, parameter, method, their node numbers, reanalysis and
    ''' cell from the given stub. Every Input property keeps its default (zero or Nothing) until the
    ''' caller sets it, and a Nothing argument fails on the first read.
    ''' </summary>
    Friend Sub New(ByVal aMethodCellStub As MethodCellStub)
        MyBase.New()
        Me.SampleId = aMethodCellStub.SampleId
        Me.ParameterGroup = aMethodCellStub.ParameterGroup
        Me.ParameterGroupNode = aMethodCellStub.ParameterGroupNode
        Me.Parameter = aMethodCellStub.Parameter
        Me.ParameterNode = aMethodCellStub.ParameterNode
        Me.Method = aMethodCellStub.Method
        Me.MethodNode = aMethodCellStub.MethodNode
        Me.Reanalysis = aMethodCellStub.Reanalysis
        Me.Cell = aMethodCellStub.Cell
    End Sub

#End Region

End Class
End Namespace
