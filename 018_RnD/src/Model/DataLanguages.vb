Imports RnD.Common.Enums

Namespace Model
End Namespace
