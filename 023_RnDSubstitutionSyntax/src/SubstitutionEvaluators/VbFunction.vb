Imports RnD.BusinessLayer.Interfaces.SubstitutionSyntax
Imports RnD.Common.Interfaces
Imports RnD.Common.SubstitutionSyntax

Namespace SubstitutionEvaluators
    ''' <summary>
    ''' Wraps a reflected method of an ISubstitutable object and calls it, converting arguments to
    ''' the declared parameter types when a direct call fails.
    ''' </summary>
    Public Class VbFunction : Implements IVbFunction
        Public ReadOnly Property ParentObject As ISubstitutable Implements IVbFunction.ParentObject

        Public ReadOnly Property Method As Reflection.MethodInfo Implements IVbFunction.Method

        Private ReadOnly mCustomizationObjectFactory As ICustomizationObjectFactory
        Public ReadOnly Property Parameters As List(Of Reflection.ParameterInfo) Implements IVbFunction.Parameters

        Public Sub New(ByVal aParentObject As ISubstitutable, ByVal aMethod As System.Reflection.MethodInfo, ByVal aCustomizationObjectFactory As ICustomizationObjectFactory)
            ParentObject = aParentObject
            Method = aMethod
            mCustomizationObjectFactory = aCustomizationObjectFactory
            ' The parameter list is read once here, and Execute uses each Position as the index
            ' into the argument list.
            Parameters = aMethod.GetParameters().ToList()
        End Sub

        ''' <summary>
        ''' A TargetInvocationException comes from the invoked method itself and is rethrown
        ''' unchanged. Any other failure, such as an argument of the wrong type, moves on to the
        ''' conversion attempt below.
        ''' </summary>
        Public Function Execute(ByVal aParameters As IEnumerable(Of Object)) As Object Implements IVbFunction.Execute
            Try
                Return Method.Invoke(ParentObject, aParameters)
            Catch ex As Reflection.TargetInvocationException
                Throw
            Catch ex As Exception
                'Invoke did not work because of a wrong type. try to convert it to the right one
            End Try

            Try
                Dim lParameters As New List(Of Object)
                lParameters.AddRange(aParameters)

                For Each lParameter In Parameters

                    If Not lParameter.ParameterType.Equals(aParameters(lParameter.Position).GetType()) Then
                        ' The converted value is inserted at the parameter's position, and the
                        ' original, now one place further on, is removed. For example, ("5", x)
                        ' with an Integer first parameter becomes (5, "5", x) and then (5, x).
                        lParameters.Insert(lParameter.Position, GetFunctionArgumentInstance(aParameters(lParameter.Position), lParameter))
                        lParameters.RemoveAt(lParameter.Position + 1)
                    End If

                Next
                Return Method.Invoke(ParentObject, lParameters.ToArray())
            Catch ex As Exception
                'Still an error. Give up and pass it on to the caller
                Throw
            End Try

            Return Nothing
        End Function

        ''' <summary>
        ''' Tries Convert.ChangeType first, for example "5" to Integer. If that fails, a DTO passed
        ''' to a customization-object parameter is exchanged through the factory. Any other failure
        ''' yields Nothing.
        ''' </summary>
        Private Function GetFunctionArgumentInstance(ByVal aInstance As Object, ByVal aParameter As Reflection.ParameterInfo) As Object
            Dim lInstanceWithCorrectType As Object = Nothing
            If aInstance.GetType() = aParameter.ParameterType Then
                lInstanceWithCorrectType = Convert.ChangeType(aInstance, aParameter.ParameterType)
            Else
                'Convert dto instance to custo instance
                Try
                    lInstanceWithCorrectType = Convert.ChangeType(aInstance, aParameter.ParameterType)
                    Return lInstanceWithCorrectType
                Catch ex As Exception
                    'Ignore error, will be handled below
                End Try

                If TypeOf (aInstance) Is IBaseDTO AndAlso
                        GetType(Model.ICustomizationObject).IsAssignableFrom(aParameter.ParameterType) Then
                    'Dirty hack for now to avoid trouble with interfaces
                    lInstanceWithCorrectType = mCustomizationObjectFactory.BusinessLayerAPI.GetCustomizationObject(aInstance)
                End If
            End If
            Return lInstanceWithCorrectType
        End Function
    End Class

End Namespace
