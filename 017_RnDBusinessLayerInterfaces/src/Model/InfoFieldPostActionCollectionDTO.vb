Imports RnD.Common.Interfaces

Namespace Model
''' <summary>
''' These are public fields rather than properties, so tools that read only properties skip them.
''' Every collection starts as Nothing until it is assigned.
''' </summary>
Public Class InfoFieldPostActionCollectionDTO
    ''' <summary>
    ''' Contains the end InfoFieldPostAction for each InfoField, either an InfoCard node or an
    ''' app start node. Hence the date type Object
    ''' </summary>
    ''' <remarks></remarks>
    Public InfoCardParent As Object
    ''' <summary>
    ''' Contains all plain InfoFieldPostAction objects
    ''' </summary>
    ''' <remarks></remarks>
    Public PostActions As List(Of PostActionDTO)
    ''' <summary>
    ''' Contains all PostAction numeric variables
    ''' </summary>
    ''' <remarks></remarks>
    Public NumericVariables As Dictionary(Of String, Double?)
    ''' <summary>
    ''' Contains all PostAction string variables
    ''' </summary>
    ''' <remarks></remarks>
    Public StringVariables As Dictionary(Of String, String)
    ''' <summary>
    ''' Contains all PostAction variables without value
    ''' </summary>
    ''' <remarks></remarks>
    Public EmptyVariables As Dictionary(Of String, String)

    Public SelectedItems As String

End Class
End Namespace
