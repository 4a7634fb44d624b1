Imports RnD.Common
Imports RnD.Model.EF

Namespace DataReader
    Friend Class SamplePropertyReader
        Inherits PropertyReaderBase(Of Data.SampleKeys, Data.SampleProperties, SampleSequenceRecord)

#Region " Constructors "

        Public Sub New(ByVal aSession As EF.Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

#End Region

        ''' <summary>
        ''' Delivers the appropriate entity ids from a data record
        ''' </summary>
        ''' <param name="aDbDataRecord">delivers the corresponding data record</param>
        ''' <returns>delivers the entity ids</returns>
        Protected Overrides Function ExtractEntityKeys(ByVal aDbDataRecord As System.Data.Common.DbDataRecord) As Data.SampleProperties
            Return New Data.SampleProperties With {.Keys = New Data.SampleKeys With {.SampleId = Me.GetSampleId(aDbDataRecord)}}
        End Function

        ''' <summary>
        ''' Sets the corresponding id values in the dictionary
        ''' </summary>
        ''' <param name="aKeySet">the dictionary for ids</param>
        ''' <param name="aIdSet">the entity ids</param>
        Protected Overrides Sub SetKeyValuesInDictionary(ByVal aKeySet As Dictionary(Of String, Decimal), ByVal aIdSet As Data.SampleKeys)
            aKeySet(mSampleIdProperty) = aIdSet.SampleId
        End Sub

        ''' <summary>
        ''' Adds the entity sets which are connected via foreign key to the query builder with aEntityQueryBuilder.JoinEntitySet
        ''' </summary>
        ''' <param name="aEntityQueryBuilder">the builder for db queries</param>
        Protected Overrides Sub AddAdditionalEntitySets(ByVal aEntityQueryBuilder As EntityQueryBuilder)
            aEntityQueryBuilder.JoinEntitySet(mStatusEntitySet, EntitySetName, New Dictionary(Of String, String) _
                                                                            From {{mStatusEntityKey, mSampleStatusProperty}})
        End Sub

#Region " Constants "

        ''' <summary>
        ''' Lazy initialization for key properties array
        ''' </summary>
        Protected Overrides ReadOnly Property KeyProperties As String()
            Get
                If mKeyProperties Is Nothing Then
                    mKeyProperties = {mSampleIdProperty}
                End If
                Return mKeyProperties
            End Get
        End Property

        ''' <summary>
        ''' Main entity expression selector
        ''' </summary>
        Protected Overrides ReadOnly Property MainEntitySelectorExpression As Linq.Expressions.Expression(Of Func(Of RnDConnection, System.Data.Entity.DbSet(Of SampleSequenceRecord)))
            Get
                Return Function(x) x.RndvSc
            End Get
        End Property

        ''' <summary>
        ''' Constant string pointing to the sample ID (SampleSequenceRecord.SC in R&D DB)
        ''' </summary>
        Private ReadOnly mSampleIdProperty As String = Utils.GetPropertyName(Of SampleSequenceRecord, Decimal)(Function(x) x.SC)
        ''' <summary>
        ''' Constant string pointing to sample status (SampleSequenceRecord.SS in R&D DB)
        ''' </summary>
        Private ReadOnly mSampleStatusProperty As String = Utils.GetPropertyName(Of SampleSequenceRecord, Decimal?)(Function(x) x.SS)

        ''' <summary>
        ''' Constant string pointing to the key of the entity set which stores sample status (RndvSs.SS in R&D DB)
        ''' </summary>
        Private ReadOnly mStatusEntityKey As String = Utils.GetPropertyName(Of RndvSs, Decimal)(Function(x) x.SS)
        ''' <summary>
        ''' Constant containing the name of the entity set which stores sample status
        ''' </summary>
        Private ReadOnly mStatusEntitySet As String = Utils.GetPropertyName(Of RnDConnection, System.Data.Entity.DbSet(Of RndvSs))(Function(x) x.RndvSs)

#End Region

#Region " Methods "

        ''' <summary>
        ''' Delivers the sample ID
        ''' </summary>
        ''' <param name="aDbDataRecord">the data record</param>
        ''' <returns>the sample ID from data record</returns>
        Private Function GetSampleId(ByVal aDbDataRecord As System.Data.Common.DbDataRecord) As Decimal
            Return Convert.ToDecimal(aDbDataRecord(mSampleIdProperty), Globalization.CultureInfo.InvariantCulture)
        End Function

#End Region

    End Class
End Namespace
