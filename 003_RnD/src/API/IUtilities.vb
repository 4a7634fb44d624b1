' Declares shared helper operations for API callers. It turns JSON text into customization objects
' or typed values and serializes any object back to text. It also maps parameter type strings to
' identifiers, filters RndvStPp rows by context key values, exports exportable objects as XML or
' JSON, manages named locks and switches to the default language.
Imports RnD.Model
Imports RnD.Model.BaseTypes
Imports RnD.Model.EF

Namespace API
    Public Interface IUtilities
        Function Deserialize(aJson As String) As ICustomizationObject
        Function Deserialize(Of T)(aJson As String) As T
        Function Serialize(aObject As Object) As String
        Function GetParameterSpecIdentifier(aType As String) As String
        Function GetParameterTargetIdentifier(aType As String) As String
        Function GetParameterLimitIdentifier(aType As String) As String
        Function GetSampleContextDetails(aRndvSc As RndvSc) As List(Of IContextKeyValue)
        ''' <summary>
        ''' aSource is passed ByRef, so an implementation may replace the caller's list as well as
        ''' return a filtered list.
        ''' </summary>
        Function ApplyContextKeyFilters(ByRef aSource As List(Of RndvStPp), aRndvSt As RndvSt, aFilters As List(Of IContextKeyValue)) As List(Of RndvStPp)
        Function ExportToXml(aObject As ICustomizationExportableObject) As String
        Function ExportToJson(aObject As ICustomizationExportableObject) As String
        ''' <summary>
        ''' Pair each acquisition with ReleaseNamedLock for the same name, or with
        ''' ReleaseAllNamedLocks.
        ''' </summary>
        Sub AcquireNamedLock(aLockName As String, Optional aAllowCallsFromSameSession As Boolean = True)
        Sub ReleaseAllNamedLocks()
        Sub ReleaseNamedLock(aLockName As String)
        Sub SwitchToDefaultLanguage()
    End Interface
End Namespace
