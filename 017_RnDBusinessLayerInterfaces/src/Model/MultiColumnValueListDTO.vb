Namespace Model
Public Class MultiColumnValueListDTO

    'first element of the dictionaries are the key, while the other vaes are the values of the other columns
    'key: column name
    'value: list value of the column name passed
    Public Property Data As List(Of Dictionary(Of String, String))

    Public Property LocalizedData As ValueList(Of ValueListBaseDTO)

    ''' <summary>
    ''' Columns is an ordered list, unlike the Data dictionaries, whose entries are found by column
    ''' name.
    ''' </summary>
    Public Property Columns As List(Of String)

End Class
End Namespace
