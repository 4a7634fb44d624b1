' Lists a DTO type's localizable properties as reflection PropertyInfo objects.
Imports System.Reflection
Imports RnD.BusinessLayer.EF.Common
Namespace Task
Public Interface ILocalizablePropertyGetter
    Function GetLocalizableProperties(ByVal aEntityTypeDto As Type) As List(Of PropertyInfo)

End Interface
End Namespace
