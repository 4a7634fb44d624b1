' Holds the settings of a parameter group together with its parameter stubs, and keeps the group
' node of those stubs in step with the group's own node whenever it is assigned.
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Namespace Stubs
    Public Class ParameterGroupStub
        Inherits ParameterStubBase
        Implements IBaseStub

#Region "       Private Fields"

        Private mParameterGroupNode As Nullable(Of Decimal)

#End Region

#Region "       Constructor"

        ''' <summary>
        ''' Being Friend, the constructor lets only code in this assembly create instances.
        ''' </summary>
        Friend Sub New()
        End Sub

#End Region

#Region "       Public Properties"

        Public Property ConfirmAssign As NullableBool
        Public Property AllowAnyParameter As NullableBool
        Public Property NeverCreateMethods As NullableBool
        Public Property Reanalysis As Nullable(Of Decimal)
        Public Property ParameterGroupClass As String
        ''' <summary>
        ''' List of the parameter stubs that are assigned to the current parameter group.
        ''' </summary>
        Public Property Parameters As ICollection(Of ParameterStub)
#End Region

#Region "       Override Properties"

        Public Overrides Property ParameterGroupNode() As Decimal?
            Get
                Return mParameterGroupNode
            End Get
            Set(ByVal value As Decimal?)
                mParameterGroupNode = value
                ' Only stubs already in Parameters at assignment time receive the node; stubs
                ' added later keep their own value, and a Nothing collection stores just the
                ' group's value.
                If Parameters IsNot Nothing Then
                    For Each lParameterStub In Parameters
                        lParameterStub.ParameterGroupNode = value
                    Next
                End If
            End Set
        End Property

#End Region
    End Class
End Namespace
