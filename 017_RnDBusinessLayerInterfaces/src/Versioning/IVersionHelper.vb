' Declares a lookup of the Decimal versions of an object of a given ObjectType, identified by a
' dictionary of string keys.
Imports System.Collections.Generic
Imports RnD.Common.Enums

Namespace Versioning
    Public Interface IVersionHelper
        Function GetVersions(ByVal objType As ObjectType, ByVal aKeyList As Dictionary(Of String, String)) As Decimal()
    End Interface
End Namespace
