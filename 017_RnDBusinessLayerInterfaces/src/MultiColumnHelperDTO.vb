''' <summary>
''' Carries the arguments for one multi-column lookup: SQL text, filter, skip and take counts, a
''' language flag, and details about the task key and object involved. Every field except columnID
''' is filled by the single constructor, and each optional argument has a default.
''' </summary>
Public Class MultiColumnHelperDTO
    Public Context As String
    Public sql As String
    Public filter As String
    Public skip As Integer
    Public take As Integer
    Public multiLanguage As Boolean
    Public columnType As String
    Public columnID As String
    Public taskKeyContext As String
    Public objectID As Decimal
    Public objectParentID As Decimal
    Public objectVersion As Decimal
    Public objectType As String
    Public noContextString As String
    Public keySequence As Decimal
    Public keyValueSource As String

    ''' <summary>
    ''' Optional arguments default to an empty string or 0, except aObjectType, which defaults to
    ''' Nothing. For example, passing only the six required values leaves objectID, objectVersion
    ''' and keySequence at 0.
    ''' </summary>
    Public Sub New(aContext As String, aSql As String, aFilter As String, aSkip As Integer, aTake As Integer, aMultiLang As Boolean, Optional aTaskKeyContext As String = "", Optional aObjectID As Decimal = 0, Optional aObjectVesion As Decimal = 0, Optional aObjectType As String = Nothing, Optional aColumnType As String = "", Optional aObjectParentID As Decimal = 0, Optional aNoContextString As String = "", Optional aKeySequence As Decimal = 0, Optional aKeyValueSource As String = "")
        Me.Context = aContext
        Me.sql = aSql
        Me.filter = aFilter
        Me.skip = aSkip
        Me.take = aTake
        Me.multiLanguage = aMultiLang
        Me.taskKeyContext = aTaskKeyContext
        Me.objectID = aObjectID
        Me.objectParentID = aObjectParentID
        Me.objectVersion = aObjectVesion
        Me.objectType = aObjectType
        Me.columnType = aColumnType
        Me.noContextString = aNoContextString
        Me.keySequence = aKeySequence
        Me.keyValueSource = aKeyValueSource
    End Sub

End Class
