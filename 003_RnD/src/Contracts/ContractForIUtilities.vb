' Implements every IUtilities member with a body that only throws NotSupportedException, so the
' class carries the interface's contract definitions and is never meant to run. Being Friend and
' MustInherit, it cannot be created directly or used outside its assembly. Members are grouped by
' the interface's areas: serialization, context keys, named locks, import/export and language
' switching. It keeps no state and needs no call order, since every call fails in the same way.
Imports RnD.Model
Imports RnD.Model.EF
Imports RnD.Model.BaseTypes
Imports RnD.API

Namespace Contracts
Friend MustInherit Class ContractForIUtilities
    Implements IUtilities

#Region "Object Serialization"
    ''' <summary>
    ''' Both Deserialize overloads map to IUtilities.Deserialize: this one returns
    ''' ICustomizationObject, and the generic one lets the caller choose the result type T.
    ''' </summary>
    Public Function Deserialize(aJson As String) As ICustomizationObject Implements IUtilities.Deserialize
        Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
    End Function

    Public Function Deserialize(Of T)(aJson As String) As T Implements IUtilities.Deserialize
        Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
    End Function

    Public Function Serialize(aObject As Object) As String Implements IUtilities.Serialize
        Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
    End Function

#End Region

#Region "Context based function"
    Public Function GetParameterLimitIdentifier(aType As String) As String Implements IUtilities.GetParameterLimitIdentifier
        Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
    End Function

    Public Function GetSampleContextDetails(aRndvSc As RndvSc) As List(Of IContextKeyValue) Implements IUtilities.GetSampleContextDetails
        Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
    End Function

    ''' <summary>
    ''' aSource is ByRef, so the interface lets an implementation replace the caller's list as well
    ''' as return a filtered one; here it is never touched because the throw comes first.
    ''' </summary>
    Public Function ApplyContextKeyFilters(ByRef aSource As List(Of RndvStPp), aRndvSt As RndvSt, aFilters As List(Of IContextKeyValue)) As List(Of RndvStPp) Implements IUtilities.ApplyContextKeyFilters
        Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
    End Function

#End Region

#Region "Handle Named locks"
    ''' <summary>
    ''' The optional default of True applies only to calls made through this class type, because VB
    ''' fills optional values at the call site from the declared type; calls made through IUtilities
    ''' use the default declared there.
    ''' </summary>
    Public Sub AcquireNamedLock(aLockName As String, Optional aAllowCallsFromSameSession As Boolean = True) Implements IUtilities.AcquireNamedLock
        Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
    End Sub

    Public Sub ReleaseAllNamedLocks() Implements IUtilities.ReleaseAllNamedLocks
        Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
    End Sub

    Public Sub ReleaseNamedLock(aLockName As String) Implements IUtilities.ReleaseNamedLock
        Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
    End Sub

#End Region

#Region "Import/Export"

    Public Function GetParameterSpecIdentifier(aType As String) As String Implements IUtilities.GetParameterSpecIdentifier
        Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
    End Function

    Public Function GetParameterTargetIdentifier(aType As String) As String Implements IUtilities.GetParameterTargetIdentifier
        Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
    End Function

    ''' <summary>
    ''' ExportToXml and ExportToJson take the same ICustomizationExportableObject argument and both
    ''' return a String, so an implementation must accept either kind of caller.
    ''' </summary>
    Public Function ExportToXml(ByVal aObject As ICustomizationExportableObject) As String Implements IUtilities.ExportToXml
        Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
    End Function

    Public Function ExportToJson(ByVal aObject As ICustomizationExportableObject) As String Implements IUtilities.ExportToJson
        Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
    End Function

#End Region

    ''' <summary>
    ''' Sits outside every region, but like the rest it throws before doing anything.
    ''' </summary>
    Public Sub SwitchToDefaultLanguage() Implements IUtilities.SwitchToDefaultLanguage
        Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
    End Sub
End Class
End Namespace
