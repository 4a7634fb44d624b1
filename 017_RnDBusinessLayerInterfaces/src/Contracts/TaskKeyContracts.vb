' Implements ITaskKey on a public MustInherit class whose three value-list methods each throw
' NotSupportedException, so it only fixes their signatures; all three return a TaskKeyValueListDTO
' and accept aFilter, aSkip and aTake.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.TaskDefinition
Imports RnD.Common.Enums

Namespace Contracts


    Public MustInherit Class TaskKeyContracts
        Implements ITaskKey

        Public Function GetSqlValueList(aSqlQuery As String, aFilter As String, aSkip As Integer, aTake As Integer) As TaskKeyValueListDTO Implements ITaskKey.GetSqlValueList
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Identifies the column through the task's type, id and nullable version plus the column's
        ''' type, id and sequence, with a ValueListType choosing the kind of list; only the version
        ''' may be Nothing.
        ''' </summary>
        Public Function GetValueList(aTaskType As String, aTaskID As String, aTaskVersion As Decimal?, aColumnType As String, aColumnId As String, aSequence As Decimal, aValueListType As ValueListType, aFilter As String, aSkip As Integer, aTake As Integer) As TaskKeyValueListDTO Implements ITaskKey.GetValueList
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Function GetValueListForColumn(aColumnType As String, aColumnId As String, aFilter As String, aSkip As Integer, aTake As Integer) As TaskKeyValueListDTO Implements ITaskKey.GetValueListForColumn
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function
    End Class

End Namespace
