Imports System.Data.Common
Imports System.Data.Entity
Imports System.Data.Entity.Core.EntityClient
Imports System.Data.Entity.Infrastructure
Imports System.Data.SqlClient
Imports System.Xml
Imports Newtonsoft.Json
Imports RnD.BusinessLayer.EF.QueryObject
Imports RnD.BusinessLayer.EF.Task
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.ValueList
Imports RnD.BusinessLayer.EF.QueryObject.SqlQueryHelper
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.QueryObject
Imports RnD.Model.EF
Imports RnD.SubstitutionSyntax.SubstitutionEvaluators
Imports RnD.BusinessLayer.Interfaces.MultiColumn


Namespace MultiColumn

    Partial Public Class MultiColumnValueList
        Inherits BusinessObject
        Implements IMultiColumnValueList

        ''' <summary>
        ''' Logger instance for logging information and error messages.
        ''' </summary>
        Private Shared Log As ILog = LogManager.GetLogger(GetType(MultiColumnValueList))

        ''' <summary>
        ''' Helper class providing default SQL statements for various fields.
        ''' </summary>
        Private Class DefaultSqlStatements

            Public Shared ReadOnly Property FrameMultiColumnQuery(ByVal aNoContextString As String) As String
                Get
                    Return String.Format("Select Main.Frame, Main.Version,Main.Description,Left(Main.frames,Len(Main.frames)-1) As 'Context' From (Select distinct ActiveFrames2.Frame, ActiveFrames2.Version, ActiveFrames2.Description, (Select isnull(ActiveFrames.Context, N' {0} ') + ',' AS [text()] From (select distinct FR_VALUE as Frame, CAST(FR_VERSION AS INT) as Version, RndSuite.RndvContext.DESCRIPTION as Context, RndSuite.RndvFr.DESCRIPTION as Description from RndSuite.RndvFr LEFT JOIN RndSuite.RndvContext ON RndSuite.RndvFr.CONTEXT = RndSuite.RndvContext.CONTEXT where RndSuite.RndvFr.ACTIVE = '1') ActiveFrames Where ActiveFrames.Frame = ActiveFrames2.Frame AND ActiveFrames.Version = ActiveFrames2.Version AND ActiveFrames.Description = ActiveFrames2.Description ORDER BY ActiveFrames.Frame, ActiveFrames.Version, ActiveFrames.Description For XML PATH ('')) [frames] From (select distinct FR_VALUE as Frame, CAST(FR_VERSION AS INT) as Version, RndSuite.RndvContext.DESCRIPTION as Context, RndSuite.RndvFr.DESCRIPTION as Description from RndSuite.RndvFr LEFT JOIN RndSuite.RndvContext ON RndSuite.RndvFr.CONTEXT = RndSuite.RndvContext.CONTEXT where RndSuite.RndvFr.ACTIVE = '1') as ActiveFrames2) [Main]", If(aNoContextString, String.Empty).Replace("'", "''"))
                End Get
            End Property

            ''' <summary>
            ''' Default SQL statement for retrieving user name.
            ''' </summary>
            Private Shared ReadOnly UserNameQuery As String _
                = "SELECT Coalesce(LAST_NAME + ', ','') + Coalesce(FIRST_NAME, '') + Coalesce(' ' + MIDDLE_NAME, '') as FULLNAME, CONTACT as VALUEFIELD_UserId FROM RndSuite.RndvContact "

            ''' <summary>
            ''' Default SQL statement for retrieving status.
            ''' </summary>
            Private Shared ReadOnly StatusQuery As String _
                = "SELECT DESCRIPTION, SS as VALUEFIELD_StatusId FROM RndSuite.RndvSs WHERE SS IN (SELECT DISTINCT SS FROM RndSuite.{0})"

            ''' <summary>
            ''' Default SQL statement for retrieving specification type.
            ''' </summary>
            Private Shared ReadOnly SpecTypeQuery As String _
                = "SELECT DESCRIPTION, STYPE as VALUEFIELD_STYPE FROM RndSuite.RndvStype"

            ''' <summary>
            ''' Default SQL statement for retrieving BOM item specification.
            ''' </summary>
            Private Shared ReadOnly BomItemSpQuery As String _
                = "SELECT DISTINCT SP_VALUE as Material, DESCRIPTION as Description, SP_VALUE  as VALUEFIELD_SP_VALUE FROM RndvSp"

            ''' <summary>
            ''' Default SQL statement for retrieving document type.
            ''' </summary>
            Private Shared ReadOnly DocTypeQuery As String _
                = "SELECT DESCRIPTION, DC_TP AS VALUEFIELD_DC_TP FROM RndSuite.RndvDcTp"

            ''' <summary>
            ''' Dictionary containing default SQL statements for various fields.
            ''' </summary>
            Private Shared ReadOnly ForeignKeyColumnIDs As System.Collections.Generic.Dictionary(Of String, String) _
                = New System.Collections.Generic.Dictionary(Of String, String) From {
                        {"PLANNED_EXECUTOR", UserNameQuery},
                        {"WHO", UserNameQuery},
                        {"EXECUTOR", UserNameQuery},
                        {"ASSIGNED_BY", UserNameQuery},
                        {"CREATED_BY", UserNameQuery},
                        {"SS", StatusQuery},
                        {"STYPE", SpecTypeQuery},
                        {"CHILD_SP_VALUE", BomItemSpQuery},
                        {"DC_TP", DocTypeQuery}
                    }

            ''' <summary>
            ''' Retrieves the default SQL statement for a given column ID.
            ''' </summary>
            ''' <param name="aColumnID">The column ID.</param>
            ''' <param name="aColumnType">The column type (optional).</param>
            ''' <returns>The default SQL statement.</returns>
            Public Shared Function GetDefaultSqlStatement(ByVal aColumnID As String, Optional ByVal aColumnType As String = "") As String
                Dim defaultSqlStatement As String = String.Empty
                If ForeignKeyColumnIDs.TryGetValue(aColumnID, defaultSqlStatement) Then
                    If aColumnID = "SS" Then
                        defaultSqlStatement = String.Format(defaultSqlStatement, "[" & If(aColumnType, String.Empty).Replace("]", "]]") & "]")
                    End If
                End If
                Return defaultSqlStatement
            End Function
        End Class

        ''' <summary>
        ''' Class for handling SQL statement encryption.
        ''' </summary>
        Public Class SqlStatementEncryption
            ''' <summary>
            ''' Keys for the encryption and the HMAC of SQL statements, made at random once per process:
            ''' only this process can make or read a token.
            ''' </summary>
            Private Shared ReadOnly mEncryptionKey(31) As Byte
            Private Shared ReadOnly mAuthenticationKey(31) As Byte

            Shared Sub New()
                Using lRandom As System.Security.Cryptography.RandomNumberGenerator = System.Security.Cryptography.RandomNumberGenerator.Create()
                    lRandom.GetBytes(mEncryptionKey)
                    lRandom.GetBytes(mAuthenticationKey)
                End Using
            End Sub

            ''' <summary>
            ''' Encrypts the SQL statement using AES encryption with a random IV, followed by an HMAC
            ''' over IV and ciphertext.
            ''' </summary>
            ''' <param name="aSqlStatement">The SQL statement to encrypt.</param>
            ''' <returns>The encrypted SQL statement: IV, ciphertext and HMAC in Base64.</returns>
            Public Shared Function EncryptString(ByVal aSqlStatement As String) As String
                Dim encryptedBytes() As Byte
                Dim encryptedSqlStatement As String

                Using aesAlgorithm As System.Security.Cryptography.Aes = System.Security.Cryptography.Aes.Create()
                    aesAlgorithm.Key = mEncryptionKey
                    aesAlgorithm.GenerateIV()
                    Dim encryptor As System.Security.Cryptography.ICryptoTransform = aesAlgorithm.CreateEncryptor(aesAlgorithm.Key, aesAlgorithm.IV)

                    Using memoryStream As New System.IO.MemoryStream()
                        memoryStream.Write(aesAlgorithm.IV, 0, aesAlgorithm.IV.Length)
                        Using cryptoStream As New System.Security.Cryptography.CryptoStream(memoryStream, encryptor, System.Security.Cryptography.CryptoStreamMode.Write)
                            Using streamWriter As New System.IO.StreamWriter(cryptoStream)
                                streamWriter.Write(aSqlStatement)
                            End Using
                            encryptedBytes = memoryStream.ToArray()
                        End Using
                    End Using
                End Using
                Using hmac As New System.Security.Cryptography.HMACSHA256(mAuthenticationKey)
                    encryptedBytes = encryptedBytes.Concat(hmac.ComputeHash(encryptedBytes)).ToArray()
                End Using

                encryptedSqlStatement = Convert.ToBase64String(encryptedBytes)
                Return encryptedSqlStatement
            End Function

            ''' <summary>
            ''' Decrypts the encrypted SQL statement using AES decryption, after its HMAC is checked.
            ''' </summary>
            ''' <param name="aEncryptedSqlStatement">The encrypted SQL statement to decrypt.</param>
            ''' <returns>The decrypted SQL statement.</returns>
            ''' <exception cref="System.Security.Cryptography.CryptographicException">The token was not made by EncryptString in this process, or was changed.</exception>
            Public Shared Function DecryptString(ByVal aEncryptedSqlStatement As String) As String
                Dim IV(15) As Byte
                Dim buffer() As Byte = Convert.FromBase64String(aEncryptedSqlStatement)
                Dim decryptedSqlStatement As String

                Dim dataLength As Integer = buffer.Length - 32
                Dim difference As Integer = If(dataLength < IV.Length, 1, 0)
                If difference = 0 Then
                    Using hmac As New System.Security.Cryptography.HMACSHA256(mAuthenticationKey)
                        Dim mac() As Byte = hmac.ComputeHash(buffer, 0, dataLength)
                        For i As Integer = 0 To mac.Length - 1
                            difference = difference Or (mac(i) Xor buffer(dataLength + i))
                        Next
                    End Using
                End If
                If difference <> 0 Then
                    Throw New System.Security.Cryptography.CryptographicException("The SQL statement token is not valid.")
                End If
                Array.Copy(buffer, IV, IV.Length)

                Using aesAlgorithm As System.Security.Cryptography.Aes = System.Security.Cryptography.Aes.Create()
                    aesAlgorithm.Key = mEncryptionKey
                    aesAlgorithm.IV = IV
                    Dim decryptor As System.Security.Cryptography.ICryptoTransform = aesAlgorithm.CreateDecryptor(aesAlgorithm.Key, aesAlgorithm.IV)

                    Using memoryStream As New System.IO.MemoryStream(buffer, IV.Length, dataLength - IV.Length)
                        Using cryptoStream As New System.Security.Cryptography.CryptoStream(memoryStream, decryptor, System.Security.Cryptography.CryptoStreamMode.Read)
                            Using streamReader As New System.IO.StreamReader(cryptoStream)
                                decryptedSqlStatement = streamReader.ReadToEnd()
                            End Using
                        End Using
                    End Using
                End Using

                Return decryptedSqlStatement
            End Function
        End Class

        ''' <summary>
        ''' Class responsible for providing data from a query result.
        ''' </summary>
        Partial Private Class DataProvider
            Implements IDisposable

            ''' <summary>
            ''' The query reader for retrieving data.
            ''' </summary>
            Private _queryReader As IQueryMethod

            ''' <summary>
            ''' Filter string for filtering the result data.
            ''' </summary>
            Private _filter As String()

            ''' <summary>
            ''' The number of records to skip in the result.
            ''' </summary>
            Private _skip As Int32

            ''' <summary>
            ''' The maximum number of records to retrieve.
            ''' </summary>
            Private _take As Int32

            ''' <summary>
            ''' Multi-language flag.
            ''' </summary>
            Private _mLang As Boolean

            ''' <summary>
            ''' The result multi-column value list.
            ''' </summary>
            Private _result As MultiColumnValueListDTO = New MultiColumnValueListDTO

            ''' <summary>
            ''' The number of columns in the result.
            ''' </summary>
            Public _columns As Integer

            ''' <summary>
            ''' Disposes the data provider and releases resources.
            ''' </summary>
            Public Sub Dispose() Implements IDisposable.Dispose
                _queryReader.Dispose()
                _queryReader = Nothing
                _result = Nothing
                _filter = Nothing
            End Sub

            ''' <summary>
            ''' Initializes a new instance of the DataProvider class.
            ''' </summary>
            ''' <param name="aQueryReader">The query reader.</param>
            ''' <param name="aFilter">The filter string.</param>
            ''' <param name="aSkip">The number of records to skip.</param>
            ''' <param name="aTake">The maximum number of records to retrieve.</param>
            ''' <param name="aMultiLang">Flag indicating multi-language support.</param>
            Public Sub New(ByVal aQueryReader As IQueryMethod, ByVal aFilter As String, ByVal aSkip As Int32, ByVal aTake As Int32, ByVal aMultiLang As Boolean)
                _queryReader = aQueryReader
                _filter = If(String.IsNullOrWhiteSpace(aFilter), Nothing, aFilter.Split(New Char() {" "c}))
                _skip = aSkip
                _take = aTake
                _mLang = aMultiLang
            End Sub

            ''' <summary>
            ''' Gets the query result as a MultiColumnValueListDTO object.
            ''' </summary>
            ''' <returns>The query result as a MultiColumnValueListDTO object.</returns>
            Friend Function GetResult() As MultiColumnValueListDTO
                _result.Data = _queryReader.GetQueryResult(Of List(Of Dictionary(Of String, String)), Dictionary(Of String, String))(AddressOf OnDataReading, _mLang, AddressOf OnMetadataInit)
                Return _result
            End Function

            ''' <summary>
            ''' Gets the localized query result as a MultiColumnValueListDTO object.
            ''' </summary>
            ''' <returns>The localized query result as a MultiColumnValueListDTO object.</returns>
            Friend Function GetLocalizedResult() As MultiColumnValueListDTO
                _result.LocalizedData = _queryReader.GetQueryResult(Of ValueList(Of ValueListBaseDTO), ValueListBaseDTO _
                )(AddressOf OnDataReadingLoc, _mLang, AddressOf OnMetadataInit)
                _result.LocalizedData.IsMultiLang = _queryReader.IsMultiColumn
                Return _result
            End Function

            ''' <summary>
            ''' Event handler for the initialization of metadata.
            ''' </summary>
            ''' <param name="aDataReader">The data reader.</param>
            Private Sub OnMetadataInit(ByVal aDataReader As IDataReader)
                _columns = aDataReader.FieldCount
                _result.Columns = New List(Of String)(_columns)
                For i As Integer = 0 To _columns - 1
                    Dim column = aDataReader.GetName(i)
                    If _result.Columns.Contains(column) Then
                        Throw New Global.RnD.Common.Exceptions.BusinessException("SQL statement must contain unique column names.")
                    End If
                    If column.Equals(String.Empty) Then
                        column = "DefaultColumn" + i.ToString
                    End If
                    _result.Columns.Add(column)
                Next
                _queryReader.GoOn = (_take > 0)
            End Sub

            ''' <summary>
            ''' Pages the rows that passed the filter: the first _skip are dropped (Nothing), the next
            ''' _take are kept, and reading stops (GoOn) once they are.
            ''' </summary>
            Private Function Count(Of T As Class)(ByVal aRow As T) As T
                If _skip > 0 Then
                    _skip -= 1
                    Return Nothing
                End If
                _take -= 1
                _queryReader.GoOn = (_take > 0)
                Return aRow
            End Function

            ''' <summary>
            ''' Event handler for reading data from the data reader.
            ''' </summary>
            ''' <param name="aDataReader">The data reader.</param>
            ''' <returns>The dictionary containing the row data.</returns>
            Private Function OnDataReading(ByVal aDataReader As IDataReader) As Dictionary(Of String, String)
                Dim filterCounter As Int32, rowValue As String, rowData As New Dictionary(Of String, String)(_columns)

                For i As Integer = 0 To _columns - 1
                    rowValue = aDataReader.GetValue(i).ToString()
                    If (_filter IsNot Nothing) AndAlso filterCounter < _filter.Length Then filterCounter += ApplyFilter(rowValue, filterCounter)
                    rowData.Add(_result.Columns(i), rowValue)
                Next
                Return If(_filter IsNot Nothing AndAlso filterCounter <> _filter.Length, Nothing, Count(rowData))
            End Function

            ''' <summary>
            ''' Event handler for reading localized data from the data reader.
            ''' </summary>
            ''' <param name="aDataReader">The data reader.</param>
            ''' <returns>The ValueListBaseDTO object containing the localized row data.</returns>
            Private Function OnDataReadingLoc(ByVal aDataReader As IDataReader) As ValueListBaseDTO
                Dim row = ValueListBase(Of RndvIeList, RndvIeSql, RndvIe).LocalizaedSqlSelector(_queryReader, aDataReader, _mLang)
                If _filter IsNot Nothing AndAlso (ApplyFilter(row.Value_S, 0) < _filter.Length) Then
                    Return Nothing
                End If
                Return Count(row)
            End Function

            ''' <summary>
            ''' Applies the filter to a value and returns the number of filter matches.
            ''' </summary>
            ''' <param name="aValue">The value to filter.</param>
            ''' <param name="aStart">The start index of the filter.</param>
            ''' <returns>The number of filter matches.</returns>
            Private Function ApplyFilter(aValue As String, aStart As Int32) As Int32
                Dim searchPosition As Int32, matchCounter As Int32

                For filterCounter As Integer = aStart To _filter.Count - 1
                    searchPosition = aValue.IndexOf(_filter(filterCounter), searchPosition, StringComparison.OrdinalIgnoreCase)
                    If searchPosition < 0 Then Exit For
                    searchPosition += _filter(filterCounter).Length
                    matchCounter += 1
                Next
                Return matchCounter
            End Function
        End Class

        ''' <summary>
        ''' Initializes a new instance of the MultiColumnValueList class.
        ''' </summary>
        ''' <param name="aSession">The database session.</param>
        Public Sub New(ByVal aSession As ISession(Of Global.RnD.Model.EF.RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Gets the filtered value list.
        ''' </summary>
        ''' <param name="aPostData">The helper class containing post data.</param>
        ''' <returns>The filtered value list.</returns>
        Friend Function GetFilteredValueList(ByVal aPostData As MultiColumnHelperDTO) As MultiColumnValueListDTO Implements IMultiColumnValueList.GetFilteredValueList
            Dim queryMethods As New SqlQueryMethods(Session)
            If aPostData.skip < 0 OrElse aPostData.take < 0 Then
                aPostData.take = -1
            End If
            aPostData.sql = GetSqlStatement(aPostData)
            If aPostData.sql = String.Empty Then
                Return GetEmptyResult()
            End If
            Dim result As New MultiColumnValueListDTO With {
                .LocalizedData = New ValueList(Of ValueListBaseDTO)
            }

            ' Get list of substitution (task key def + contexts)
            Dim substitutionList As IHasInfocardsAndAttributes = Nothing
            If aPostData.Context IsNot Nothing Then
                substitutionList = aPostData.Context.Deserialize(Of IHasInfocardsAndAttributes)()

                If substitutionList.Attributes Is Nothing Then
                    substitutionList.Attributes = New List(Of AttributeDTO)
                End If
            End If

            Dim resultData As String
            Dim provider As DataProvider
            Dim sqlCommand As SqlCommand = Nothing


            If aPostData.taskKeyContext IsNot Nothing AndAlso aPostData.sql IsNot Nothing AndAlso aPostData.sql.Contains("{") AndAlso aPostData.sql.Contains("}") Then
                Dim taskKeys = JsonConvert.DeserializeObject(Of List(Of TaskKeyContextDTO))(aPostData.taskKeyContext)
                aPostData.sql = SqlQueryMethods.TryGetCleanSqlQuery(aPostData.sql)
                Dim sqlSubstitutionExpressions = New TaskKey(Session).GetSubstitutions(aPostData.sql, taskKeys)
                sqlCommand = SqlQueryMethods.GetSqlCommand(aPostData.sql, sqlSubstitutionExpressions, TryCast(Session.Context.Database.Connection, SqlConnection))
            End If

            If sqlCommand Is Nothing Then
                resultData = GetSQLStatementWithOrderClause(queryMethods.GetChangedQueryAfterSubstitution(aPostData.sql, substitutionList))
            Else
                resultData = GetSQLStatementWithOrderClause(sqlCommand.CommandText)
            End If

            ' resultDataReader is disposed within dataProvider
            Dim resultDataReader As SqlQueryReaderHelper = New SqlQueryReaderHelper(Session, resultData, queryMethods, Nothing)
            resultDataReader.SetSqlCommandText(resultData)
            resultDataReader.SetSqlCommand(sqlCommand)
            provider = New DataProvider(resultDataReader, aPostData.filter, aPostData.skip, aPostData.take, aPostData.multiLanguage)
            Dim resultDTO As MultiColumnValueListDTO
            Try
                resultDTO = If(aPostData.multiLanguage, provider.GetLocalizedResult(), provider.GetResult())
            Finally
                If sqlCommand IsNot Nothing Then sqlCommand.Dispose()
                resultDataReader.Dispose()
                provider.Dispose()
            End Try

            Return resultDTO
        End Function

        ''' <summary>
        ''' The SQL statement stored for a value list owner (its SQL row's SQLTEXT); Nothing when
        ''' the owner has no SQL row.
        ''' </summary>
        Friend Function GetSqlStatement(Of TSqlEntity As Global.RnD.Common.Interfaces.IEntityWithSQLValue, TParentEntity As Global.RnD.Common.Interfaces.IHasSqlEntity(Of TSqlEntity))(ByVal aParentInstance As TParentEntity) As String
            Dim lSqlEntity As TSqlEntity = aParentInstance.SqlNavigationProperty
            Return If(lSqlEntity Is Nothing, Nothing, lSqlEntity.SQLTEXT)
        End Function

        ''' <summary>
        ''' Gets the SQL statement based on the given post data.
        ''' </summary>
        ''' <param name="aPostData">The helper class containing post data.</param>
        ''' <returns>The SQL statement.</returns>
        Private Function GetSqlStatement(ByVal aPostData As MultiColumnHelperDTO) As String
            Dim sqlQuery As String = String.Empty
            If aPostData?.objectType IsNot Nothing Then
                Select Case aPostData.objectType
                    Case "TaskKeyDTO"
                        If aPostData.columnType = "selectDialog" AndAlso aPostData.keyValueSource <> String.Empty Then
                            sqlQuery = SqlStatementEncryption.DecryptString(aPostData.keyValueSource)
                        Else
                            Dim taskKeyDetail = Session.Context.RndvTkDetails.FirstOrDefault(Function(x) x.TK = aPostData.objectID AndAlso x.VERSION = aPostData.objectVersion _
                                    AndAlso x.COL_ID = aPostData.columnID AndAlso x.SEQ = aPostData.keySequence)
                            If taskKeyDetail IsNot Nothing Then
                                sqlQuery = GetSqlStatement(Of RndvTkDetailsSql, RndvTkDetails)(taskKeyDetail)
                            End If
                            If sqlQuery = String.Empty Then
                                sqlQuery = DefaultSqlStatements.GetDefaultSqlStatement(aPostData.columnID, aPostData.columnType)
                            End If
                        End If
                    Case "InfoFieldDTO", "InfoFieldFullDTO", "InfoProfileInfoFieldDefinitionFullDTO"
                        If aPostData.objectVersion < 0 Then
                            aPostData.objectVersion = VersionValidator.GetActiveVersion(Of RndvIe)(aPostData.objectID, -1D)
                        End If
                        Dim infoField = Session.Context.RndvIe.FirstOrDefault(Function(x) x.IE = aPostData.objectID AndAlso x.VERSION = aPostData.objectVersion)
                        If infoField Is Nothing Then Exit Select
                        sqlQuery = GetSqlStatement(Of RndvIeSql, RndvIe)(infoField)

                    Case "MethodDefinitionMethodCellDTO"
                        Dim methodCell = Session.Context.RndvMtCell.FirstOrDefault(Function(x) x.CELL = aPostData.objectID AndAlso x.VERSION = aPostData.objectVersion AndAlso x.MT = aPostData.objectParentID)
                        If methodCell Is Nothing Then Exit Select
                        sqlQuery = GetSqlStatement(Of RndvMtCellSql, RndvMtCell)(methodCell)
                    Case "FrameFullDTO"
                        sqlQuery = DefaultSqlStatements.FrameMultiColumnQuery(aPostData.noContextString)
                    Case "AttributeDTO"
                        Dim attribute = Session.Context.RndvAu.FirstOrDefault(Function(x) x.AU = aPostData.objectID AndAlso x.VERSION = aPostData.objectVersion)
                        If attribute IsNot Nothing Then
                            sqlQuery = GetSqlStatement(Of RndvAuSql, RndvAu)(attribute)
                        End If
                End Select
            End If

            Return sqlQuery
        End Function

        ''' <summary>
        ''' Gets the filtered existing value list.
        ''' </summary>
        ''' <param name="aPostData">The helper class containing post data.</param>
        ''' <returns>The filtered existing value list.</returns>
        Friend Function GetFilteredExistingValueList(ByVal aPostData As MultiColumnHelperDTO) As MultiColumnValueListDTO
            If aPostData.skip < 0 OrElse aPostData.take < 0 Then
                aPostData.take = -1
            End If
            If aPostData.sql Is Nothing Then
                Return GetEmptyResult()
            End If
            Dim result As New MultiColumnValueListDTO With {
                .LocalizedData = New ValueList(Of ValueListBaseDTO)
            }
            Dim resultDataReader As New ESqlQueryReaderHelper(Session, aPostData.sql, Nothing, Nothing)
            Using provider As New DataProvider(resultDataReader, aPostData.filter, aPostData.skip, aPostData.take, aPostData.multiLanguage)
                Return provider.GetResult()
            End Using
        End Function

        ''' <summary>
        ''' Gets the metadata for the filtered value list based on the given post data.
        ''' </summary>
        ''' <param name="aPostData">The helper class containing post data.</param>
        ''' <returns>The metadata for the filtered value list.</returns>
        Public Function GetFilteredValueListMetadata(ByVal aPostData As MultiColumnHelperDTO) As MultiColumnValueListDTO Implements IMultiColumnValueList.GetFilteredValueListMetadata
            Return GetFilteredValueListMetadata(GetSqlStatement(aPostData))
        End Function

        ''' <summary>
        ''' Gets the metadata for the filtered value list based on the given SQL statement.
        ''' </summary>
        ''' <param name="aSql">The SQL statement.</param>
        ''' <returns>The metadata for the filtered value list.</returns>
        Public Function GetFilteredValueListMetadata(ByVal aSql As String) As MultiColumnValueListDTO Implements IMultiColumnValueList.GetFilteredValueListMetadata
            If aSql = String.Empty Then
                Return GetEmptyResult()
            End If

            Dim result As New MultiColumnValueListDTO With {
                .Data = New List(Of Dictionary(Of String, String))
            }

            Dim lDb As System.Data.Entity.Database = Session.Context.Database
            Using cmd As DbCommand = lDb.Connection.CreateCommand()
                cmd.CommandType = CommandType.Text
                cmd.Connection = Session.Context.Database.Connection
                cmd.CommandText = GetCommandText(aSql, "TOP 0")
                cmd.Transaction = If(lDb.CurrentTransaction Is Nothing, Nothing, lDb.CurrentTransaction.UnderlyingTransaction)

                result.Columns = GetResultColumns(cmd)
            End Using
            Return result
        End Function

        Public Function GetFilteredExistingValueListMetadata(aSql As String) As MultiColumnValueListDTO
            If String.IsNullOrWhiteSpace(aSql) Then
                Return GetEmptyResult()
            End If

            Dim result As New MultiColumnValueListDTO With {
                .Data = New List(Of Dictionary(Of String, String))
            }

            Dim c As EntityConnection = CType(DirectCast(Session.Context, IObjectContextAdapter).ObjectContext.Connection, EntityConnection)
            Using cmd As EntityCommand = c.CreateCommand()
                cmd.CommandType = CommandType.Text
                cmd.CommandText = GetCommandText(aSql, "TOP(0)")
                cmd.Transaction = c.CurrentTransaction

                result.Columns = GetResultColumns(cmd)
            End Using
            Return result
        End Function

        ''' <summary>
        ''' Gets an empty multi-column value list.
        ''' </summary>
        ''' <returns>The empty multi-column value list.</returns>
        Private Function GetEmptyResult() As MultiColumnValueListDTO
            Return New MultiColumnValueListDTO With {
                .Data = New List(Of Dictionary(Of String, String)),
                .Columns = New List(Of String),
                .LocalizedData = New ValueList(Of ValueListBaseDTO)
            }
        End Function

        ''' <summary>
        ''' Gets the command text based on the given SQL statement and the top clause.
        ''' </summary>
        ''' <param name="aSql">The SQL statement.</param>
        ''' <param name="aTop">The top clause.</param>
        ''' <returns>The command text.</returns>
        Private Function GetCommandText(ByVal aSql As String, aTop As String) As String
            aSql = New SqlQueryMethods(Session).GetChangedQueryAfterSubstitution(aSql, Nothing)

            ' get index of substring "top", if it exists
            Dim topMatch As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(aSql, "^select\s+(distinct\s+|all\s+)?top ", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            Dim topIdx As Integer = If(topMatch.Success, topMatch.Index + topMatch.Length - 4, -1)
            If topIdx > 0 Then
                Return aSql.Substring(0, topIdx) + aTop + aSql.Substring(aSql.IndexOf(" "c, topIdx + 4))
            Else
                Dim substringIdx As Integer
                If aSql.IndexOf("select distinct ", StringComparison.OrdinalIgnoreCase) = 0 Then
                    substringIdx = "select distinct ".Length
                ElseIf aSql.IndexOf("select all ", StringComparison.OrdinalIgnoreCase) = 0 Then
                    substringIdx = "select all ".Length
                ElseIf aSql.IndexOf("select ", StringComparison.OrdinalIgnoreCase) = 0 Then
                    substringIdx = "select ".Length
                Else
                    Throw New BusinessException(GetTranslatedException("InvalidCommand"))
                End If
                Return "SELECT " + aTop + " " + aSql.Substring(substringIdx)
            End If
        End Function

        ''' <summary>
        ''' Gets the result columns based on the specified command.
        ''' </summary>
        ''' <param name="aCommand">The database command.</param>
        ''' <returns>The list of column names.</returns>
        Private Function GetResultColumns(ByVal aCommand As IDbCommand) As List(Of String)
            Dim columnCount As Integer
            Dim columnCheck As List(Of String)

            Try
                Using reader As IDataReader = aCommand.ExecuteReader(CommandBehavior.SequentialAccess)
                    columnCount = reader.FieldCount
                    columnCheck = New List(Of String)(columnCount)
                    For i As Integer = 0 To columnCount - 1
                        If reader.GetName(i) = "" Then
                            columnCheck.Add("DefaultColumn" & i.ToString)
                        Else
                            columnCheck.Add(reader.GetName(i))
                        End If

                    Next
                End Using
            Catch ex As SqlException
                columnCheck = New List(Of String)(1) From {"-1"}
            End Try

            Return columnCheck
        End Function

        ''' <summary>
        ''' Gets the SQL statement with an ORDER BY clause.
        ''' </summary>
        ''' <param name="aSql">The SQL statement.</param>
        ''' <returns>The SQL statement with the ORDER BY clause.</returns>
        Private Shared Function GetSQLStatementWithOrderClause(ByVal aSql As String) As String
            aSql = SqlQueryMethods.TryGetCleanSqlQuery(aSql)
            If aSql.IndexOf("order by ", StringComparison.OrdinalIgnoreCase) < 0 Then
                aSql = aSql + " ORDER BY 1 ASC"
            End If
            Return aSql
        End Function
    End Class
End Namespace
