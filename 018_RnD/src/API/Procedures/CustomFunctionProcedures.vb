' Runs a code-mask custom function chosen by name and returns the mask it produces. The name is
' first resolved as a BaseCodeMask and, only if that fails, as a BaseCustomCodeMask. Each run is
' wrapped in a CustomCodeStopwatchScope bound to the factory's generic session. If neither lookup
' finds a function, the result is an empty string rather than an error.
Imports RnD.API.Interfaces.Procedures
Imports RnD.API.Procedures
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.Common.CustomFunctions
Imports RnD.Model
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.Model.EF


Namespace API.Procedures
    Friend Class CustomFunctionProcedures : Inherits Procedure : Implements ICustomFunctionProcedures
        Public Sub New(aBusinessFactorySession As BusinessObjectFactory)
            MyBase.New(aBusinessFactorySession)
        End Sub

        Public Function ExecuteCodeMaskCustomFunction(ByVal aCustomFunction As String, ByVal aContext As ICustomizationObject, ByVal aReferenceDate As DateTimeOffset?) As String Implements ICustomFunctionProcedures.ExecuteCodeMaskCustomFunction

            Dim lSession As ISession(Of RnDConnection) = BusinessObjectFactory.GenericFactorySession
            Dim lResult As String = String.Empty

            ' Resolution is tried with the BaseCodeMask type first, so a name that resolves under
            ' both types always runs as a plain code mask.
            Dim lLcCustomFunction As BaseCodeMask = BusinessObjectFactory.CustomFunctionResolver.GetCustomFunction(Of BaseCodeMask)(aCustomFunction)

            'we will have a Code Mask Custom Function
            If Not lLcCustomFunction Is Nothing Then
                ' The Using block disposes the scope when GetCodeMask returns or throws, so the
                ' scope covers exactly the custom code call.
                Using lScope = New CustomCodeStopwatchScope(lSession, lLcCustomFunction)

                    ' The second argument is always Nothing here; the reference date is passed
                    ' through unchanged, including Nothing.
                    lResult = lLcCustomFunction.GetCodeMask(aContext, Nothing, aReferenceDate)
                End Using
            Else
                ' Reached only when no BaseCodeMask exists for the name; if this lookup also
                ' returns Nothing, lResult keeps its empty-string default.
                Dim lCcCustomFunction As BaseCustomCodeMask = BusinessObjectFactory.CustomFunctionResolver.GetCustomFunction(Of BaseCustomCodeMask)(aCustomFunction)

                'we will have a CC Code Mask Custom Function
                If Not lCcCustomFunction Is Nothing Then
                    Using lScope = New CustomCodeStopwatchScope(lSession, lCcCustomFunction)
                        ' This variant takes only the context, so aReferenceDate has no effect on
                        ' custom code masks.
                        lResult = lCcCustomFunction.GetCodeMask(aContext)
                    End Using
                End If
            End If
            Return lResult
        End Function

    End Class
End Namespace
