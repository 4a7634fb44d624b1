Imports System.Collections.Generic
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Namespace Model
  Public Class RequestClassHierarchyDTO
    Inherits BaseDTO
    ''' <summary>
    ''' A list of request classes associated with a given request
    ''' </summary>
    Public Property RequestClasses As List(Of RequestClassDTO)

    ''' <summary>
    ''' The getter always returns RequestClassHierarchy and the setter discards input. Overloads
    ''' hides the BaseDTO member, so code holding a BaseDTO reference reads the base property
    ''' instead.
    ''' </summary>
    Public Overloads Property ObjectType As ObjectType
      Get
        Return ObjectType.RequestClassHierarchy
      End Get
      Set(value As ObjectType)
      End Set
    End Property
  End Class
End Namespace
