Imports RnD.BusinessLayer.EF.DataReader.Data
Imports RnD.Common.Enums

Namespace Worksheet

	''' <summary>
    ''' Represents the definition of a column in the worksheet.
    ''' </summary>
	Friend Class WorksheetDetailsColumnDefinition
		''' <summary>
		''' Title, Editable, Hidden, DisplayWidth and ShouldApplyFormat are copied into the grid
		''' header cell by PopulateHeader; Title becomes its only cell row.
		''' </summary>
		Public Property ObjectType As ObjectType
		Public Property PropertyName As String
		Public Property Editable As Boolean
		Public Property ObjectDefinitionId As Decimal
		Public Property ObjectDefinitionTextId As String
		Public Property Title As String
		Public Property Hidden As NullableBool
		Public Property TitlePropertySelector As String
		Public Property DisplayWidth As Decimal?
		''' <summary>
		''' Defaults to True, so formatting is applied unless a definition turns it off.
		''' </summary>
		Public Property ShouldApplyFormat As Boolean = True
		''' <summary>
		''' The keys of the sample method (and its reanalysis) whose properties give the column its
		''' title when TitlePropertySelector is set.
		''' </summary>
		Public Property SampleBasedMethodId As Decimal?
		Public Property ParameterGroupId As Decimal?
		Public Property ParameterGroupNode As Decimal?
		Public Property ParameterId As Decimal?
		Public Property ParameterNode As Decimal?
		Public Property MethodId As Decimal?
		Public Property MethodNode As Decimal?
		Public Property Reanalysis As Decimal?
	End Class

	''' <summary>
    ''' Represents the data retrieved from the Data Reader
    ''' </summary>
	Friend Class WorksheetDetailsData

		''' <summary>
		''' The result set
		''' </summary>
		Public Property Rows As List(Of WorksheetDetailsRow)

		''' <summary>
		''' The total number of rows.
		''' </summary>
		Public Property TotalRows As Integer

		''' <summary>
		''' Use for passive cycle refresh evaluation
		''' </summary>
		Public Property HasCalculatedMethodCells As Boolean

		''' <summary>
        ''' Represents a row of results
        ''' </summary>
		Friend Class WorksheetDetailsRow
			Public Property RowNr As Decimal
			''' <summary>
			''' The keys of the sample and the method on the row (its RNDV_WS_SC and RNDV_WS_SC_ME rows).
			''' </summary>
			Public Property SampleId As Decimal?
			Public Property ParameterId As Decimal?
			Public Property MethodId As Decimal?
			Public Property SampleProperties As SampleProperties
			Public Property SampleAttributes As SampleAttrs
			Public Property SampleInfoFields As List(Of SampleInfoFields)
			Public Property MethodProperties As List(Of MethodProperties)
			Public Property MethodAttributes As List(Of MethodAttrs)
			Public Property MethodCellProperties As List(Of MethodCellProperties)
			''' <summary>
			''' Starts as NullableBool.Undefined, not an explicit value, until a row sets it.
			''' </summary>
			Public Property FixedPosition As NullableBool = NullableBool.Undefined
		End Class
	End Class
End Namespace
