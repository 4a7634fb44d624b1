Namespace Model
End Namespace
