' Carries the objects a substitution may draw from, from a request list through to a user, along
' with the substitutable functions available to it.
Imports RnD.Common.SubstitutionSyntax

Namespace Model.SubstitutionSyntax
Public Class SubstitutionContext

    Public Sub New()
        ' Only Functions is created here. Every other property stays Nothing until a caller sets
        ' it, so consumers must check them before use.
        Functions = New List(Of ISubstitutable)
    End Sub

    Public Property RequestList As List(Of RnD.Model.IRequest)
    Public Property Request As RnD.Model.IRequest
    Public Property Sample As RnD.Model.ISample
    Public Property ParameterGroup As RnD.Model.IParameterGroup
    Public Property Parameter As RnD.Model.IParameter
    Public Property Method As RnD.Model.IMethod
    Public Property Specification As RnD.Model.ISpecification
    Public Property Plate As RnD.Model.IPlate
    Public Property SchedulerEvent As RnD.Model.ISchedulerEvent
    Public Property User As RnD.Model.IUser


    Public Property Functions As List(Of ISubstitutable)
End Class
End Namespace
