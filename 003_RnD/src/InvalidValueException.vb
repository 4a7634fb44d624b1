''' <summary>
''' Raised for a Nothing input or a read of EmptyValue; UnresolvedValueException covers
''' UnresolvedValue.
''' </summary>
Public Class InvalidValueException
    Inherits Exception

End Class

Public Class UnresolvedValueException
    Inherits Exception

End Class
