' Describes one reflected method and invokes it through a delegate compiled with Reflection.Emit.
' The constructor records the name, return type and parameter types, storing the element type for
' ByRef parameters, and builds the delegate once with Create. Match and ExactMatch compare a list
' of argument types against those recorded types to choose an overload, and CallMe then runs the
' delegate with a target and an object array.
Imports System.Collections.Generic
Imports System.Reflection.Emit
Imports System.Reflection
Namespace MetaData
    Public Class MethodMetaData
        Private mMethodInfo As MethodInfo
        Private mParametherInfo As New List(Of ParameterInfo)
        ''' <summary>
        ''' Holds the element type for ByRef parameters, e.g. Integer rather than Integer&amp;, so
        ''' Match and ExactMatch can be given the plain argument types.
        ''' </summary>
        Public mParameterTypeList As New List(Of Type)
        Private mReturnType As Type
        Private mCaller As Func(Of Object, Object(), Object) = Nothing
        Public Name As String = ""
        Public IsFunction As Boolean = False


        ''' <summary>
        ''' Leaves mCaller as Nothing and the parameter list empty, so CallMe returns Nothing and
        ''' only an empty type list matches.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(aMethodInfo As MethodInfo)
            mMethodInfo = aMethodInfo
            Name = aMethodInfo.Name
            mReturnType = aMethodInfo.ReturnType
            mParametherInfo = aMethodInfo.GetParameters().ToList()
            For Each lPara In mParametherInfo
                mParameterTypeList.Add(If(lPara.ParameterType.IsByRef, lPara.ParameterType.GetElementType(), lPara.ParameterType))
            Next
            IsFunction = aMethodInfo.ReturnType <> GetType(Void)
            mCaller = Create(mMethodInfo)
        End Sub

        ''' <summary>
        ''' The generated code throws TargetParameterCountException when parameters has the wrong
        ''' length; a ByRef argument is passed via a local copy, so changes the method makes to it
        ''' are not written back into parameters.
        ''' </summary>
        Public Function CallMe(target As Object, parameters() As Object) As Object
            If Not mCaller Is Nothing Then
                Return mCaller(target, parameters)
            End If
            Return Nothing
        End Function


        ''' <summary>
        ''' Requires identical types: for a method taking (Object, Integer),
        ''' ExactMatch(GetType(String), GetType(Integer)) is False while Match returns True because
        ''' Object is assignable from String; a Nothing entry never matches.
        ''' </summary>
        Public Function ExactMatch(ParamArray aParameters As Type()) As Boolean
            If aParameters.Length = mParameterTypeList.Count Then
                For i = 0 To aParameters.Length - 1
                    Dim lAParameter As Type = If(aParameters(i) Is Nothing, Nothing, aParameters(i))
                    Dim lRelevantProperty As Type = mParameterTypeList(i)
                    If Not (lAParameter = lRelevantProperty) Then
                        Return False
                    End If
                Next

                Return True
            End If

            Return False
        End Function

        Public Function Match(ParamArray aParameters As Type()) As Boolean
            If aParameters.Length = mParameterTypeList.Count Then
                For i = 0 To aParameters.Length - 1
                    Dim lAParameter As Type = If(aParameters(i) Is Nothing, Nothing, aParameters(i))
                    Dim lRelevantProperty As Type = mParameterTypeList(i)
                    ' IsAssignableFrom accepts derived types and implemented interfaces, and
                    ' returns False for a Nothing entry.
                    If Not lRelevantProperty.IsAssignableFrom(lAParameter) Then
                        Return False
                    End If
                Next

                Return True
            End If

            Return False
        End Function

        Public Shared Function Create(method As MethodInfo) As Func(Of Object, Object(), Object)

            Dim paramInfo = method.GetParameters()
            Dim paramCount As Integer = paramInfo.Length
            Dim dynamicMethodParms As Type() = New Type(1) {GetType(Object), GetType(Object())}
            ' The delegate signature is (target As Object, args As Object()) returning Object;
            ' associating the method with the declaring type gives it access to that type's
            ' non-public members.
            Dim dynMethod As New DynamicMethod("", GetType(Object), dynamicMethodParms, method.DeclaringType)

            Dim ilGen As ILGenerator = dynMethod.GetILGenerator()
            Dim noException As Label = ilGen.DefineLabel()
            ' The array length is compared with the declared count and equal values jump past the
            ' throw; a Nothing array fails already at Ldlen.
            ilGen.Emit(OpCodes.Ldarg_1) ' load the parameter array onto the stack.
            ilGen.Emit(OpCodes.Ldlen)
            ilGen.Emit(OpCodes.Ldc_I4, paramCount)
            ilGen.Emit(OpCodes.Beq, noException)

            ' Throw a TargetParameterCountException.
            ilGen.Emit(OpCodes.Newobj, GetType(TargetParameterCountException).GetConstructor(Type.EmptyTypes))
            ilGen.Emit(OpCodes.Throw)

            ilGen.MarkLabel(noException)

            ' Static methods ignore target; for instance methods it becomes the first argument of
            ' the call.
            If Not method.IsStatic Then
                ilGen.Emit(OpCodes.Ldarg_0) ' load the target object onto the stack.
            End If

            For i As Integer = 0 To paramCount - 1
                ilGen.Emit(OpCodes.Ldarg_1) ' push the parameter array onto the stack.
                ilGen.Emit(OpCodes.Ldc_I4, i) ' push the index of the parameter to be passed onto the stack.
                ilGen.Emit(OpCodes.Ldelem_Ref) ' load the parameter.

                Dim paramType As Type = paramInfo(i).ParameterType

                ' A ByRef argument is unboxed to its element type, stored in a fresh local and
                ' passed by that local's address; value types are unboxed, and reference types are
                ' passed as the Object taken from the array.
                If paramType.IsByRef Then
                    Dim elementType As Type = paramType.GetElementType()
                    ilGen.Emit(OpCodes.Unbox_Any, elementType)
                    Dim byRefLocal As LocalBuilder = ilGen.DeclareLocal(elementType)
                    ilGen.Emit(OpCodes.Stloc, byRefLocal)
                    ilGen.Emit(OpCodes.Ldloca, byRefLocal)
                ElseIf paramType.IsValueType Then
                    ilGen.Emit(OpCodes.Unbox_Any, paramType)
                End If
            Next

            ' Sealed or non-virtual methods use Call; overridable ones use Callvirt so that an
            ' override in the target's runtime type runs.
            If method.IsFinal Or Not method.IsVirtual Then ' if the method is not overridden, or sealed, call directly
                ilGen.Emit(OpCodes.Call, method)
            Else
                ilGen.Emit(OpCodes.Callvirt, method)
            End If

            ' A value-type result is boxed and a Sub pushes Nothing, so every generated delegate
            ' returns an Object.
            If method.ReturnType <> GetType(Void) Then
                If method.ReturnType.IsValueType Then
                    ilGen.Emit(OpCodes.Box, method.ReturnType)
                End If
            Else
                ilGen.Emit(OpCodes.Ldnull)
            End If

            ilGen.Emit(OpCodes.Ret)
            Return CType(dynMethod.CreateDelegate(GetType(Func(Of Object, Object(), Object))), Func(Of Object, Object(), Object))
        End Function

        ''' <summary>
        ''' Only the name is shown, so overloads print the same.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return String.Format("{0}", Name)
        End Function
    End Class

End Namespace
