Imports RnD.Common.Interfaces
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common.Enums

Namespace Model

    ''' <summary>
    ''' Only Application is Required, so Feature and Topic may be left Nothing. Codes are limited to
    ''' 20 characters and descriptions to 80.
    ''' </summary>
    Public Class FunctionalAccessRightDTO
        Inherits BaseDTO

        ''' <summary>
        ''' The application the functional rule applies on.
        ''' </summary>
        <Required>
        <MaxLength(20)>
        Public Property Application As String

        ''' <summary>
        ''' The application description
        ''' </summary>
        <MaxLength(80)>
        Public Property Description As String

        ''' <summary>
        ''' The feature the functional rule applies on.
        ''' </summary>
        <MaxLength(20)>
        Public Property Feature As String

        ''' <summary>
        ''' The feature description
        ''' </summary>
        <MaxLength(80)>
        Public Property FeatureDescription As String

        ''' <summary>
        ''' The topic the functional rule applies on.
        ''' </summary>
        <MaxLength(20)>
        Public Property Topic As String

        ''' <summary>
        ''' The topic description
        ''' </summary>
        <MaxLength(80)>
        Public Property TopicDescription As String

        ''' <summary>
        ''' 1/0 indication whether the user has access to the specific feature.
        ''' </summary>
        Public Property FunctionalAccess As NullableBool

        ''' <summary>
        ''' 1/0 indication whether a viewdefinition/plugin has overriden the functional rule behaviour.
        ''' </summary>
        Public Property OverridenFunctionalAccess As NullableBool

    End Class

End Namespace
