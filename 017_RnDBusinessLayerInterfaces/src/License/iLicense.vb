' Extends ISessionObject with two queries: the list of available licenses, and an owner returned
' as a custom key-value pair of a string and a Boolean.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Interfaces

Namespace License
    Public Interface ILicense
        Inherits ISessionObject

#Region "Methods"

        ''' <summary>
        ''' Returns a list of available licenses
        ''' </summary>
        Function GetLicenses() As IEnumerable(Of LicenseDTO)

        Function GetOwner() As Global.RnD.Common.Utilities.CustomKeyValuePair(Of String, Boolean)

#End Region

    End Interface
End Namespace
