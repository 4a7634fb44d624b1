' Implements ICustomFunctionResolver with members that throw NotSupportedException, keeping only
' interface contract definitions. The generic methods are constrained to IBaseCustomFunction, so
' every requested type must implement it.
Imports System.Runtime.CompilerServices
Imports System.ServiceModel
Imports System.ServiceModel.Web

Namespace Contracts
    Public MustInherit Class CustomFunctionResolverContracts
        Implements CustomFunctions.ICustomFunctionResolver

        Public Function GetCustomFunction(Of TFunctionType As Global.RnD.Common.CustomFunctions.IBaseCustomFunction)(aCustomFunctionShortDescription As String) _
            As TFunctionType Implements CustomFunctions.ICustomFunctionResolver.GetCustomFunction

            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Function GetCustomFunctions(Of TFunctionType As Global.RnD.Common.CustomFunctions.IBaseCustomFunction)() As List(Of TFunctionType) Implements CustomFunctions.ICustomFunctionResolver.GetCustomFunctions
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Returns Nothing instead of throwing, so reading ExportedTypes through this class yields
        ''' no sequence, and enumerating it raises NullReferenceException.
        ''' </summary>
        Public ReadOnly Property ExportedTypes As IEnumerable(Of Type) Implements CustomFunctions.ICustomFunctionResolver.ExportedTypes
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Generic like the two lookups, so the caller names the function type when normalizing a
        ''' short description.
        ''' </summary>
        Public Function NormalizeCustomFunctionShortDescription(Of TFunctionType As Global.RnD.Common.CustomFunctions.IBaseCustomFunction)(aShortDescription As String) As String Implements CustomFunctions.ICustomFunctionResolver.NormalizeCustomFunctionShortDescription
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' The empty body lets disposal through this class succeed without doing anything, unlike
        ''' the other members, which throw.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace
