' Reads info field values for samples from the RndvScIi set, keyed by sample, info card id and
' info card node. It plugs into ChildEntityReaderBase: the three key columns go into the query
' filter through SetKeyValuesInDictionary, and the info field id and value form the child id/value
' pair. Records that share the three keys are merged into one SampleInfoFields whose Items hold
' the values by field id. Column names come from property selectors resolved once per instance,
' and key columns are read from records by name.
Imports System.Data.Common
Imports RnD.BusinessLayer.EF.DataReader.EntityQueryFilters
Imports RnD.BusinessLayer.EF.DataReader.Data
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common.Exceptions
Imports RnD.Common
Imports RnD.Model.EF

Imports System.Globalization

Namespace DataReader
    Friend Class SampleInfoFieldReader
        Inherits ChildEntityReaderBase(Of SampleInfoFieldKeys, SampleInfoFields, RndvScIi)

#Region "Members"
        ''' <summary>
        ''' Column names resolved from RndvScIi property selectors; the same strings are used to
        ''' build the query and to read record columns by name.
        ''' </summary>
        Private ReadOnly mSampleKeyProperty As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RndvScIi, Decimal)(Function(x) x.SC)
        Private ReadOnly mInfoFieldIdProperty As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RndvScIi, Decimal)(Function(x) x.II)
        Private ReadOnly mInfoFieldValueProperty As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RndvScIi, String)(Function(x) x.IIVALUE)
        Private ReadOnly mInfoCardIdProperty As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RndvScIi, Decimal)(Function(x) x.IC)
        Private ReadOnly mInfoCardNodeProperty As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RndvScIi, Decimal)(Function(x) x.ICNODE)
#End Region

#Region "Business methods"

        <MethodBoundaryAspect.Fody.Attributes.DebugLogger>
        Protected Overrides Function ExtractEntityKeys(aDbDataRecord As DbDataRecord) As SampleInfoFields
            ' Keys come from the first record seen for an item, so InfoFieldId holds that record's
            ' field id, while the values of all the item's fields go into Items.
            Dim lSampleInfoField As New SampleInfoFields

            lSampleInfoField.Keys = New SampleInfoFieldKeys

            lSampleInfoField.Keys.SampleId = GetSampleId(aDbDataRecord)
            lSampleInfoField.Keys.InfoCardId = GetInfoCardId(aDbDataRecord)
            lSampleInfoField.Keys.InfoCardNode = GetInfoCardNode(aDbDataRecord)
            lSampleInfoField.Keys.InfoFieldId = GetInfoFieldId(aDbDataRecord)

            Return lSampleInfoField
        End Function

        ''' <summary>
        ''' Only the three grouping keys go into the filter dictionary; info field ids are narrowed
        ''' through ChildEntityIds instead.
        ''' </summary>
        Protected Overrides Sub SetKeyValuesInDictionary(aKeySet As Dictionary(Of String, Decimal), aIdSet As SampleInfoFieldKeys)
            aKeySet(mSampleKeyProperty) = aIdSet.SampleId
            aKeySet(mInfoCardIdProperty) = aIdSet.InfoCardId
            aKeySet(mInfoCardNodeProperty) = aIdSet.InfoCardNode
        End Sub

#End Region

#Region "Infrastructure"

        Protected Overrides ReadOnly Property Properties As List(Of String)
            Get
                If mProperties Is Nothing Then
                    ' Id and value stay first for the positional reads in the base ExtractResults;
                    ' the info card id and node columns are also requested.
                    mProperties = New List(Of String) From {ChildEntityIdProperty, ChildEntityValueProperty, mInfoCardIdProperty, mInfoCardNodeProperty}
                End If

                Return mProperties
            End Get
        End Property

        Protected Overrides ReadOnly Property KeyProperties() As String()
            Get
                If mKeyProperties Is Nothing Then
                    ' Three keys, so the base ExtractResults reads the info field id at index 3
                    ' and the value at index 4.
                    mKeyProperties = {mSampleKeyProperty, mInfoCardIdProperty, mInfoCardNodeProperty}
                End If

                Return mKeyProperties
            End Get
        End Property

        Protected Overrides ReadOnly Property MainEntitySelectorExpression As Linq.Expressions.Expression(Of Func(Of RnDConnection, Entity.DbSet(Of RndvScIi)))
            Get
                ' The query runs against the RndvScIi set of the connection.
                Return Function(x) x.RndvScIi
            End Get
        End Property

        Protected Overrides ReadOnly Property ChildEntityIdProperty As String
            Get
                Return mInfoFieldIdProperty
            End Get
        End Property

        Protected Overrides ReadOnly Property ChildEntityValueProperty As String
            Get
                Return mInfoFieldValueProperty
            End Get
        End Property

        ''' <summary>
        ''' Matches on sample, info card id and card node only, so records for fields 5 and 6 of the
        ''' same sample card fall into one item with two Items entries.
        ''' </summary>
        Protected Overrides Function GetDataItemSelector(aDbDataRecord As DbDataRecord) As Func(Of SampleInfoFields, Boolean)
            Dim lSampleId As Decimal = GetSampleId(aDbDataRecord)
            Dim lInfoCardId As Decimal = GetInfoCardId(aDbDataRecord)
            Dim lInfoCardNode As Decimal = GetInfoCardNode(aDbDataRecord)
            Dim lInfoFieldId As Decimal = GetInfoFieldId(aDbDataRecord)
            Return Function(x) x.Keys.SampleId = lSampleId AndAlso x.Keys.InfoCardId = lInfoCardId AndAlso x.Keys.InfoCardNode = lInfoCardNode
        End Function

#End Region

#Region "Constructors"

        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub


#End Region

#Region "Private methods"

        <MethodBoundaryAspect.Fody.Attributes.DebugLogger>
        Private Function GetSampleId(aDbDataRecord As DbDataRecord) As Decimal
            ' Reads the column by name and converts with the invariant culture, so the result does
            ' not depend on the thread culture; a DBNull value makes Convert.ToDecimal throw.
            Return Convert.ToDecimal(aDbDataRecord(mSampleKeyProperty), CultureInfo.InvariantCulture)
        End Function

        Private Function GetInfoCardId(aDbDataRecord As DbDataRecord) As Decimal
            Return Convert.ToDecimal(aDbDataRecord(mInfoCardIdProperty), CultureInfo.InvariantCulture)
        End Function

        Private Function GetInfoCardNode(aDbDataRecord As DbDataRecord) As Decimal
            Return Convert.ToDecimal(aDbDataRecord(mInfoCardNodeProperty), CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' Feeds ExtractEntityKeys; the grouping selector does not compare this value.
        ''' </summary>
        Private Function GetInfoFieldId(aDbDataRecord As DbDataRecord) As Decimal
            Return Convert.ToDecimal(aDbDataRecord(mInfoFieldIdProperty), CultureInfo.InvariantCulture)
        End Function

#End Region
    End Class
End Namespace
