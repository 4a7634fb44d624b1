' Implements IVersionHelper with a single GetVersions that always throws NotSupportedException;
' its signature returns a Decimal array for an ObjectType and a string-keyed dictionary of key
' values.
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.Versioning

Namespace Contracts
    Public MustInherit Class VersionHelperContracts
        Implements IVersionHelper

        Public Function GetVersions(objType As ObjectType, aKeyList As Dictionary(Of String, String)) As Decimal() Implements IVersionHelper.GetVersions
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function
    End Class

End Namespace
