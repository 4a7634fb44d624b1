Imports System.Runtime.CompilerServices

''' <summary>
''' The text shown for an entity, for the entities that ask for it unqualified or through IEntity.
''' </summary>
Friend Module EntityText

    <Extension>
    Friend Function GetStringFunction(aEntity As IEntity) As String
        Return RnDConnection.GetStringFunction(aEntity)
    End Function

End Module
