Imports System.Data

Imports RnD.Common.Enums

Imports RnD.Common

Namespace QueryObject
    ''' <summary>
    ''' Interface QueryMethod wraps the tasks that are connected with execute query
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IQueryMethod
    	Inherits IDisposable

        ''' <summary>
        ''' For a multi-column select the result will be a list of columns 
        ''' </summary>
    	''' <value>The Columns property gets the columns of the current QueryMethod.</value>
        ''' <remarks></remarks>
    	Property Columns As Integer()()

    	''' <value>The IsMultiColumn property gets or sets the MultiColumn of the current QueryMethod.</value>
        ''' <remarks></remarks>
    	Property IsMultiColumn As Boolean

        ''' <summary>
        ''' execute the next statement
        ''' </summary>
    	''' <value>The GoOn property gets or sets the GoOn of the current QueryMethod.</value>
        ''' <remarks></remarks>
        Property GoOn As Boolean

        ''' <summary>
        ''' The current row in the for all languages result matrix
        ''' </summary>
    	''' <value>The CurrentRow property gets or sets the CurrentRow of the current QueryMethod.</value>
        ''' <remarks></remarks>
    	Property CurrentRow As Integer

        ''' <summary>
        ''' If the result query has valid content in the language look up column
        ''' </summary>
    	''' <value>The QueryHasRequiredLang property gets or sets the QueryHasRequiredLang of the current QueryMethod.</value>
        ''' <remarks></remarks>
        Property QueryHasRequiredLang As Integer

        ''' <summary>
        ''' Try to get the query value for the current language   
        ''' </summary>
    	''' <value>The CurrentLanguage property gets the CurrentLanguage of the current QueryMethod.</value>
        ''' <remarks></remarks>
        ReadOnly Property CurrentLanguage As Integer
        
        ''' <summary>
        ''' Try to get the query default value
        ''' </summary>
    	''' <value>The DefaultLanguage property gets the DefaultLanguage of the current QueryMethod.</value>
        ''' <remarks></remarks>
        ReadOnly Property DefaultLanguage As Integer

        ''' <summary>
        ''' CanGetDefaultValue test the current row and if it exist try to get the default value    
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        
        Function CanGetDefaultValue() As Boolean

        ''' <summary>
        ''' Returns the language based on it's index
        ''' </summary>
        ''' <param name="aLangIdx">The index of the language</param>
        ''' <returns>The Id of the language</returns>
        ''' <remarks></remarks>
        Function GetLanguageId(ByVal aLangIdx As Integer) As Integer


        ''' <summary>
        ''' Returns the languages index based on it's ID
        ''' </summary>
        ''' <param name="aLangIdx">The id of the language</param>
        ''' <returns>The index of the language</returns>
        ''' <remarks></remarks>
        Function GetLanguageIndex(ByVal aLangIdx As Integer) As Integer

        ''' <summary>
        ''' Execute query based on the current queryMethod class values 
        ''' </summary>
        ''' <typeparam name="TOut">Generic type</typeparam>
        ''' <typeparam name="TOutType">Generic type</typeparam>
        ''' <param name="aSelector">Set the selector function for the current QueryMethod</param>
        ''' <param name="aInitMetadata">Defines whether we should initialize the meta data or not Here we refer to the dynamic columns when we are specifying the language</param>
        ''' <param name="aOnMetadataInit">Action to execute when we are initializing the meta data</param>
        ''' <returns>Query result value</returns>
        ''' <remarks></remarks>
        Function GetQueryResult(Of TOut As {ICollection(Of TOutType), New}, TOutType)(ByVal aSelector As Func(Of IDataReader, TOutType),
                                                                              Optional aInitMetadata As Boolean = False,
                                                                              Optional aOnMetadataInit As Action(Of IDataReader) = Nothing) As TOut

    End Interface

    ''' <summary>
    ''' Kept apart from IQueryMethod. This interface does not inherit IDisposable, so validation
    ''' needs no Using block, unlike query execution.
    ''' </summary>
    Public Interface ISqlQueryMethods
        ''' <summary>
        ''' Validates a SQL query and returns an error message. If the query is valid, an empty string is returned.
        ''' </summary>
        ''' <param name="aQuery">The query to validate.</param>
        ''' <returns>An error string if the query is invalid, or an empty string if the query is valid.</returns>
        ''' <remarks></remarks>
        
        Function ValidateQuery(ByVal aQuery As String) As String
    End Interface
    
End Namespace
