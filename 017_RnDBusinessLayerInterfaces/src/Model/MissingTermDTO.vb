Namespace Model
    

End Namespace
