' Helpers that gather the pieces of a worksheet's detail rows from the session's data context.
' Each reader or helper is created on first use, kept in its private field and reused for the
' lifetime of this object, so settings placed on a reader stay in force for later calls. Method
' attribute values are read in one batch and spread over the rows of the sample methods they
' belong to, and value list settings from the method cell definitions are copied into cell data.
' Rows are looked up by number and created on demand, so filling can add rows that did not exist
' yet.
Imports AutoMapper
Imports RnD.BusinessLayer.EF.DataReader
Imports RnD.BusinessLayer.EF.DataReader.Data
Imports RnD.BusinessLayer.EF.Layout
Imports RnD.BusinessLayer.EF.MethodDefinition
Imports RnD.BusinessLayer.EF.Sample
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Base
Imports RnD.Common.Enums
Imports RnD.Common.Utils
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Worksheet

    ''' <summary>
    ''' Reading of the Worksheet details.
    ''' This includes all the information (samples, methods, attributes, layout information, ...) needed to display a worksheet.
    ''' </summary>
    Partial Friend Class WorksheetDetailsReader
        Inherits SessionObject


#Region "Properties"

#Region "Private Properties"

        ''' <summary>
        ''' Cache for the lazily created reader below; it stays Nothing until the property is first
        ''' read, and the reader is then bound to this object's Session.
        ''' </summary>
        Private mSamplePropertyReader As SamplePropertyReader
        Private ReadOnly Property SamplePropertyReader As SamplePropertyReader
            Get
                If (mSamplePropertyReader Is Nothing) Then
                    mSamplePropertyReader = New SamplePropertyReader(Session)
                End If
                Return mSamplePropertyReader
            End Get
        End Property

        Private mSampleAttributeReader As SampleAttributeReader
        Private ReadOnly Property SampleAttributeReader As SampleAttributeReader
            Get
                If (mSampleAttributeReader Is Nothing) Then
                    mSampleAttributeReader = New SampleAttributeReader(Session)
                End If
                Return mSampleAttributeReader
            End Get
        End Property

        Private mSampleInfoFieldReader As SampleInfoFieldReader
        Private ReadOnly Property SampleInfoFieldReader As SampleInfoFieldReader
            Get
                If (mSampleInfoFieldReader Is Nothing) Then
                    mSampleInfoFieldReader = New SampleInfoFieldReader(Session)
                End If
                Return mSampleInfoFieldReader
            End Get
        End Property

        Private mReanalyzedMethodPropertyReader As ReanalyzedMethodPropertyReader
        Private ReadOnly Property ReanalyzedMethodPropertyReader As ReanalyzedMethodPropertyReader
            Get
                If (mReanalyzedMethodPropertyReader Is Nothing) Then
                    mReanalyzedMethodPropertyReader = New ReanalyzedMethodPropertyReader(Session)
                End If
                Return mReanalyzedMethodPropertyReader
            End Get
        End Property

        Private mMethodPropertyReader As MethodPropertyReader
        Private ReadOnly Property MethodPropertyReader As MethodPropertyReader
            Get
                If (mMethodPropertyReader Is Nothing) Then
                    mMethodPropertyReader = New MethodPropertyReader(Session)
                End If
                Return mMethodPropertyReader
            End Get
        End Property

        ''' <summary>
        ''' Because this reader is cached, the ChildEntityIds assigned to it in
        ''' FillSampleMethodAttributes stay set for any later use of the same instance.
        ''' </summary>
        Private mMethodAttributeReader As MethodAttributeReader
        Private ReadOnly Property MethodAttributeReader As MethodAttributeReader
            Get
                If (mMethodAttributeReader Is Nothing) Then
                    mMethodAttributeReader = New MethodAttributeReader(Session)
                End If
                Return mMethodAttributeReader
            End Get
        End Property

        Private mMethodCellPropertyReader As MethodCellPropertyReader
        Private ReadOnly Property MethodCellPropertyReader As MethodCellPropertyReader
            Get
                If (mMethodCellPropertyReader Is Nothing) Then
                    mMethodCellPropertyReader = New MethodCellPropertyReader(Session)
                End If
                Return mMethodCellPropertyReader
            End Get
        End Property

        Private mReanalyzedMethodCellPropertyReader As ReanalyzedMethodCellPropertyReader
        Private ReadOnly Property ReanalyzedMethodCellPropertyReader As ReanalyzedMethodCellPropertyReader
            Get
                If (mReanalyzedMethodCellPropertyReader Is Nothing) Then
                    mReanalyzedMethodCellPropertyReader = New ReanalyzedMethodCellPropertyReader(Session)
                End If
                Return mReanalyzedMethodCellPropertyReader
            End Get
        End Property

        ''' <summary>
        ''' Unlike the other cached helpers, this one is created without the Session.
        ''' </summary>
        Private mLayoutHelper As LayoutHelpers
        Private ReadOnly Property LayoutHelper As LayoutHelpers
            Get
                If (mLayoutHelper Is Nothing) Then
                    mLayoutHelper = New LayoutHelpers
                End If
                Return mLayoutHelper
            End Get
        End Property

        Private mSampleMethodCells As SampleMethodCells
        Private ReadOnly Property SampleMethodCells As SampleMethodCells
            Get
                If (mSampleMethodCells Is Nothing) Then
                    mSampleMethodCells = New SampleMethodCells(Session)
                End If
                Return mSampleMethodCells
            End Get
        End Property

        Private mSampleParameterMethods As SampleParameterMethods
        Private ReadOnly Property SampleParameterMethods As SampleParameterMethods
            Get
                If (mSampleParameterMethods Is Nothing) Then
                    mSampleParameterMethods = New SampleParameterMethods(Session)
                End If
                Return mSampleParameterMethods
            End Get
        End Property

        Private mValueList As MethodCellValueList
        Private ReadOnly Property ValueList As MethodCellValueList
            Get
                If (mValueList Is Nothing) Then
                    mValueList = New MethodCellValueList(Session)
                End If
                Return mValueList
            End Get
        End Property

        ''' <summary>
        ''' Exposed under the shorter property name Competence, while the field keeps the type's
        ''' name.
        ''' </summary>
        Private mSampleMethodCompetences As SampleMethodCompetences
        Private ReadOnly Property Competence As SampleMethodCompetences
            Get
                If (mSampleMethodCompetences Is Nothing) Then
                    mSampleMethodCompetences = New SampleMethodCompetences(Session)
                End If
                Return mSampleMethodCompetences
            End Get
        End Property

#End Region

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Returns the FIXED_POSITION of the template row at the sample's row number.
        ''' NullableBool.Undefined is returned when the worksheet, the sample's ST value or the matching
        ''' template row is missing, so callers must handle a third state besides True and False.
        ''' </summary>
        Private Function GetFixedPositionFromConfiguration(ByVal aWorksheetId As Decimal, ByVal aWsDetailsRow As WorksheetDetailsData.WorksheetDetailsRow, ByVal aAssignedSampleToRow As RndvWsSc) As NullableBool
            ' The first worksheet with the given WS id supplies the template and version; when
            ' none exists the method returns NullableBool.Undefined.
            Dim mWsDetail As RndvWs = Session.Context.RndvWs.FirstOrDefault(Function(x) x.WS = aWorksheetId)

            If (mWsDetail IsNot Nothing) Then
                ' A sample that is not found, or has no ST value, gives Nothing here. The method
                ' then falls through to NullableBool.Undefined.
                Dim assignedLayoutToSample = Session.Context.RndvSc.FirstOrDefault(Function(x) x.SC = aAssignedSampleToRow.SC.Value)?.ST
                ' The ST value is only checked for presence; the template row is taken from the
                ' worksheet's WT and WT_VERSION, not from the sample's ST.
                If (assignedLayoutToSample.HasValue) Then
                    ' Template and version are filtered in the query, the result is materialized
                    ' with ToList, and the row number is then matched in memory against the
                    ' sample's ROWNR.
                    Dim wtRow As RndvWtRows = Session.Context.RndvWtRows.Where(Function(x) x.WT = mWsDetail.WT.Value AndAlso
                                                                                    x.VERSION = mWsDetail.WT_VERSION.Value).ToList().
                                                                                                FirstOrDefault(Function(x) x.ROWNR = aAssignedSampleToRow.ROWNR)
                    If (wtRow IsNot Nothing) Then
                        ' When several template rows share the row number, the first one returned
                        ' by the list decides the result.
                        Return wtRow.FIXED_POSITION
                    End If
                End If
            End If

            Return NullableBool.Undefined

        End Function

#End Region

#Region "private methods for reanalyzed methods"

        ''' <summary>
        ''' Attaches method attribute values to the worksheet rows that hold the matching sample
        ''' methods, adding rows through GetRow when they are not in the list yet.
        ''' </summary>
        Private Sub FillSampleMethodAttributes(ByVal aWorksheetDetailsRows As List(Of WorksheetDetailsData.WorksheetDetailsRow),
                                                       ByVal aAssignedMethods As List(Of RndvWsScMe),
                                                       ByVal aMethodIdSets As IEnumerable(Of DataReader.Data.MethodKeys),
                                                       ByVal aMethodAttributes As List(Of WorksheetDetailsColumnDefinition))
            ' With no configured method attribute columns nothing is read and the rows are left
            ' unchanged.
            If aMethodAttributes.Any() Then
                'first read all methodAttributeValues selecting only the defined ones in Method Attribute Configuration
                ' for the current layout
                MethodAttributeReader.ChildEntityIds = aMethodAttributes.Select(Function(x) CDec(x.PropertyName)).ToList()
                ' The values for all method key sets are read in one call rather than once per
                ' row.
                Dim methodAttributeValues As List(Of MethodAttrs) = MethodAttributeReader.ReadProperties(aMethodIdSets)
                'distribute the attributes to the corresponding methods of the worksheet rows
                For Each methodAttribute As MethodAttrs In methodAttributeValues
                    'we can assign MethodAttr to the row, only if method gets to that specific row in the end 
                    'and so in parallel
                    Dim assignedMethods As IEnumerable(Of RndvWsScMe) = aAssignedMethods.Where(Function(x) x.SC = methodAttribute.Keys.SampleId AndAlso
                                                                                                   x.PG = methodAttribute.Keys.ParameterGroupId AndAlso
                                                                                                   x.PGNODE = methodAttribute.Keys.ParameterGroupNode AndAlso
                                                                                                   x.PA = methodAttribute.Keys.ParameterId AndAlso
                                                                                                   x.PANODE = methodAttribute.Keys.ParameterNode AndAlso
                                                                                                   x.ME = methodAttribute.Keys.MethodId AndAlso
                                                                                                   x.MENODE = methodAttribute.Keys.MethodNode)

                    ' A value is matched on all seven key parts; when the same method sits in
                    ' several rows, the same MethodAttrs instance is added to each of them, and a
                    ' value with no matching assigned method is not added to any row.
                    For Each assignedMethod As RndvWsScMe In assignedMethods
                        ' GetRow returns the existing row with this number or appends a new empty
                        ' one, so the Add below never meets a missing row.
                        Dim row = GetRow(assignedMethod.ROWNR, aWorksheetDetailsRows)
                        row.MethodAttributes.Add(methodAttribute)
                    Next

                Next

            End If
        End Sub

#End Region

#Region "private methods for configuration Value"

        ''' <summary>
        ''' For each cell, finds the sample's method, then the method definition cell for that
        ''' method, its MT_VERSION and the cell id, and stores the value list, its type and the
        ''' component in the cell's Items.
        ''' </summary>
        Private Sub FillInValuesFromConfigurational(ByVal aCellDataItems As IEnumerable(Of DataReader.Data.MethodCellProperties))

            For Each cellData As DataReader.Data.MethodCellProperties In aCellDataItems

                ' The sample method is needed because the definition cell is keyed by the method
                ' version recorded on it, so the cell reflects the configuration of that version.
                Dim methodCell = Session.Context.RndvScMe.FindFast(Session.Context, cellData.Keys.SampleId, cellData.Keys.ParameterGroupId, cellData.Keys.ParameterGroupNode, cellData.Keys.ParameterId, cellData.Keys.ParameterNode, cellData.Keys.MethodId, cellData.Keys.MethodNode)
                Dim configurationDefinitionMtCell = Session.Context.RndvMtCell.FindFast(Session.Context, methodCell.ME, methodCell.MT_VERSION, cellData.Keys.CellId)
                ' The value list type is derived from the definition cell's LOOK_UP_PTR_MTCELL and
                ' passed in together with its FORMAT.
                Dim valueListItems = ValueList.FillValueList(configurationDefinitionMtCell, ValueList.GetValueListType(configurationDefinitionMtCell.LOOK_UP_PTR_MTCELL), Nothing, configurationDefinitionMtCell.FORMAT, False, False)

                cellData.Items(ValueListProperty) = valueListItems
                ' The type is derived again here from the same LOOK_UP_PTR_MTCELL, so it matches
                ' the type used to build the list above.
                cellData.Items(ValueListTypeProperty) = ValueList.GetValueListType(configurationDefinitionMtCell.LOOK_UP_PTR_MTCELL)
                cellData.Items(MethodCellComponentProperty) = configurationDefinitionMtCell.CP

            Next

        End Sub

#End Region

#Region "Private Methods - General"

        ''' <summary>
        ''' Returns the row with the given number, creating it on demand; for example, with rows
        ''' numbered 1 and 3, asking for 2 appends a new row 2 at the end, so the list is not kept
        ''' in row number order.
        ''' </summary>
        Private Function GetRow(ByVal aRowNr As Decimal, ByVal aWorksheetDetailsRows As List(Of WorksheetDetailsData.WorksheetDetailsRow)) As WorksheetDetailsData.WorksheetDetailsRow
            Dim ret As WorksheetDetailsData.WorksheetDetailsRow
            ret = aWorksheetDetailsRows.FirstOrDefault(Function(x) x.RowNr = aRowNr)
            If ret Is Nothing Then
                ' The new row starts with empty lists so that callers can Add to them without null
                ' checks.
                ret = New WorksheetDetailsData.WorksheetDetailsRow With {.RowNr = aRowNr,
                                                                         .SampleInfoFields = New List(Of DataReader.Data.SampleInfoFields),
                                                                         .MethodProperties = New List(Of MethodProperties),
                                                                         .MethodAttributes = New List(Of MethodAttrs),
                                                                         .MethodCellProperties = New List(Of MethodCellProperties)}
                ' Adding to the caller's list makes later lookups for the same number return this
                ' row instead of creating a duplicate.
                aWorksheetDetailsRows.Add(ret)
            End If
            Return ret
        End Function

        ''' <summary>
        ''' Returns True only when the name equals the value held in mMethodValueStringProperty.
        ''' </summary>
        Private Function IsMethodValueString(ByVal x As String) As Boolean
            Return x = mMethodValueStringProperty
        End Function

        ''' <summary>
        ''' Returns True only when the name equals the value held in mCellValueStringProperty.
        ''' </summary>
        Private Function IsCellValueString(ByVal x As String) As Boolean
            Return x = mCellValueStringProperty
        End Function

#End Region

    End Class

End Namespace
