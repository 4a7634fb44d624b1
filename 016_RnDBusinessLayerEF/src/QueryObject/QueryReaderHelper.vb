Imports System.Data.SqlClient
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.QueryObject
Imports RnD.Model.EF
Imports RnD.Security.Annotations

Namespace QueryObject
    Partial Public MustInherit Class QueryReaderHelper
        Inherits BusinessObject
        Implements IDisposable
        Implements IQueryMethod

        Friend Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aQuery As String,
                       Optional ByVal aSqlQueryMethod As SqlQueryMethods = Nothing, Optional ByVal aContext As IHasInfocardsAndAttributes = Nothing)
            MyBase.New(aSession)
            _session = aSession
            _sqlQueryMethod = aSqlQueryMethod
            _query = aQuery
            _context = aContext
        End Sub


        Private _commandText As String = Nothing ' Save command text for error handling
        Private _sqlCommand As SqlCommand
        Private _session As ISession(Of RnDConnection)
        Private _sqlQueryMethod As SqlQueryMethods
        Private _query As String
        Private _context As IHasInfocardsAndAttributes

        Friend Sub SetSqlCommandText(aCommand As String)
            _commandText = aCommand
        End Sub

        Friend Sub SetSqlCommand(aSqlCommand As SqlCommand)
            _sqlCommand = aSqlCommand
        End Sub

        Friend Property GoOn As Boolean = True Implements IQueryMethod.GoOn

        Friend Sub Dispose() Implements IDisposable.Dispose
            _session = Nothing
            _sqlQueryMethod = Nothing
            _query = Nothing
            _commandText = Nothing
            _context = Nothing
            Columns = Nothing
        End Sub

        ''' <summary>
        ''' Set the required meta data from data reader.
        ''' </summary>
        ''' <param name="aDataReader">Datareader object</param>
        Protected Sub InitMetadata(ByVal aDataReader As IDataRecord)
            Dim lColumnCount As Integer = aDataReader.FieldCount
            ' A single-column result leaves the Columns rows Nothing and QueryHasRequiredLang at
            ' -1.
            If lColumnCount > 1 Then
                IsMultiColumn = True
                Columns(0) = New Integer(lColumnCount - 1) {}
                Columns(1) = New Integer(lColumnCount - 1) {}
                ' Decimal.ToInt32 throws OverflowException outside the Int32 range.
                Dim lCurrentLang As Integer = Decimal.ToInt32(_session.LanguageId)

                For i As Integer = 0 To lColumnCount - 1
                    ' Column names must be integer language ids; any other name throws
                    ' FormatException.
                    Columns(0)(i) = Integer.Parse(aDataReader.GetName(i))
                    Columns(1)(i) = i
                Next

                ' Put lang to desired column position
                QueryHasRequiredLang = SwampValues(Columns, Array.IndexOf(Columns(0), lCurrentLang), CurrentLanguage)

                ' Put first language to column position 1
                If lCurrentLang <> DefaultLanguage Then
                    lCurrentLang = Array.IndexOf(Columns(0), DefaultLanguage)
                    ' Target is position 1 when the user's language was found (0 + 1), else 0 (-1
                    ' + 1). Bitwise And keeps 0 if either language was found: -1 And 0 = 0.
                    QueryHasRequiredLang = QueryHasRequiredLang And SwampValues(Columns, lCurrentLang, DefaultLanguage + QueryHasRequiredLang)
                End If

                ' True only when a column for the default language exists in the result.
                _hasDefaultLang = Array.IndexOf(Columns(0), DefaultLanguage) >= 0
            End If
        End Sub

        ''' <summary>
        ''' Positions the language in first and required accordingly
        ''' </summary>
        ''' <param name="aColumns">2-Dim array of columns</param>
        ''' <param name="fromIdx">Old column index</param>
        ''' <param name="toIdx">New column index</param>
        ''' <returns>The new column index if the language was moved, otherwise the old column index</returns>
        Private Shared Function SwampValues(aColumns As Integer()(), fromIdx As Integer, toIdx As Integer) As Integer
            ' A missing language (-1) or one already in place leaves both rows unchanged.
            If fromIdx < 0 OrElse fromIdx = toIdx Then
                Return fromIdx
            Else
                Dim lTemp As Integer

                ' Language-Ids
                lTemp = aColumns(0)(toIdx)
                aColumns(0)(toIdx) = aColumns(0)(fromIdx)
                aColumns(0)(fromIdx) = lTemp

                ' Language-Indexes to original column order.
                lTemp = aColumns(1)(toIdx)
                aColumns(1)(toIdx) = aColumns(1)(fromIdx)
                aColumns(1)(fromIdx) = lTemp

                Return toIdx
            End If
        End Function


        Private _hasDefaultLang As Boolean

        Public Function CanGetDefaultValue() As Boolean Implements IQueryMethod.CanGetDefaultValue
            ' Throws NullReferenceException while Columns or its first row is Nothing.
            Return Columns(0)(CurrentLanguage) <> DefaultLanguage AndAlso _hasDefaultLang
        End Function
    End Class
End Namespace
