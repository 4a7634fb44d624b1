' Reads reanalyzed-method rows from the RndvRScMe entity set through PropertyReaderBase,
' identifying each row by an eight-part key. The property-name strings are resolved once per
' instance from typed lambdas, so renaming a model member changes them too. ExtractEntityKeys
' reads the key out of a data record, SetKeyValuesInDictionary writes it into a name-keyed
' dictionary, and KeyProperties lists it; all three use the same eight names in the same order.
' AddAdditionalEntitySets then joins the status set RndvSs and the method set RndvScMe onto the
' main set.
Imports System.Linq.Expressions
Imports System.Data.Common
Imports RnD.BusinessLayer.EF.DataReader.Data
Imports RnD.Common
Imports RnD.Model.EF
Imports PostSharp.Aspects
Imports PostSharp.Extensibility

Namespace DataReader
    Friend Class ReanalyzedMethodPropertyReader

        Inherits PropertyReaderBase(Of ReanalyzedMethodKeys, ReanalyzedMethodProperties, RndvRScMe)

        Friend Sub New(aSession As BusinessLayer.EF.Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Fields prefixed mR name RndvRScMe members, the main set's columns; the matching
        ''' unprefixed fields further down name the same members on RndvScMe and are used only as
        ''' the joined side of the method join.
        ''' </summary>
        Private ReadOnly mRSampleIdProperty As String = Utils.GetPropertyName(Of RndvRScMe, Decimal)(Function(x) x.SC)
        Private ReadOnly mRParameterGroupIdProperty As String = Utils.GetPropertyName(Of RndvRScMe, Decimal)(Function(x) x.PG)
        Private ReadOnly mRParameterGroupNodeProperty As String = Utils.GetPropertyName(Of RndvRScMe, Decimal)(Function(x) x.PGNODE)
        Private ReadOnly mRParameterIdProperty As String = Utils.GetPropertyName(Of RndvRScMe, Decimal)(Function(x) x.PA)
        Private ReadOnly mRParameterNodeProperty As String = Utils.GetPropertyName(Of RndvRScMe, Decimal)(Function(x) x.PANODE)
        Private ReadOnly mRMethodIdProperty As String = Utils.GetPropertyName(Of RndvRScMe, Decimal)(Function(x) x.ME)
        Private ReadOnly mRMethodNodeProperty As String = Utils.GetPropertyName(Of RndvRScMe, Decimal)(Function(x) x.MENODE)
        Private ReadOnly mRMethodReanalysisProperty As String = Utils.GetPropertyName(Of RndvRScMe, Decimal)(Function(x) x.REANALYSIS)
        ''' <summary>
        ''' SS is the only nullable member here, and it is the column matched against RndvSs in the
        ''' status join.
        ''' </summary>
        Private ReadOnly mRMethodStatusProperty As String = Utils.GetPropertyName(Of RndvRScMe, Decimal?)(Function(x) x.SS)
        ''' <summary>
        ''' Key member of RndvSs and the name of its set on the connection, both used only by the
        ''' status join.
        ''' </summary>
        Private ReadOnly mStatusEntityKey As String = Utils.GetPropertyName(Of RndvSs, Decimal)(Function(x) x.SS)
        Private ReadOnly mStatusEntitySet As String = Utils.GetPropertyName(Of RnDConnection, System.Data.Entity.DbSet(Of RndvSs))(Function(x) x.RndvSs)
        Private ReadOnly mSampleIdProperty As String = Utils.GetPropertyName(Of RndvScMe, Decimal)(Function(x) x.SC)
        Private ReadOnly mParameterGroupIdProperty As String = Utils.GetPropertyName(Of RndvScMe, Decimal)(Function(x) x.PG)
        Private ReadOnly mParameterGroupNodeProperty As String = Utils.GetPropertyName(Of RndvScMe, Decimal)(Function(x) x.PGNODE)
        Private ReadOnly mParameterIdProperty As String = Utils.GetPropertyName(Of RndvScMe, Decimal)(Function(x) x.PA)
        Private ReadOnly mParameterNodeProperty As String = Utils.GetPropertyName(Of RndvScMe, Decimal)(Function(x) x.PANODE)
        Private ReadOnly mMethodIdProperty As String = Utils.GetPropertyName(Of RndvScMe, Decimal)(Function(x) x.ME)
        Private ReadOnly mMethodNodeProperty As String = Utils.GetPropertyName(Of RndvScMe, Decimal)(Function(x) x.MENODE)
        ''' <summary>
        ''' Name of the RndvScMe set on the connection, the target of the second join.
        ''' </summary>
        Private ReadOnly mMethodEntitySet As String = Utils.GetPropertyName(Of RnDConnection, System.Data.Entity.DbSet(Of RndvScMe))(Function(x) x.RndvScMe)

        <PostSharp.Patterns.Diagnostics.Log(AttributeTargetMemberAttributes:=MulticastAttributes.UserCode, AttributeTargetTypes:="RnD.BusinessLayer.EF.DataReader.*")>
        Protected Overrides Function ExtractEntityKeys(aDbDataRecord As DbDataRecord) As ReanalyzedMethodProperties
            ' Only Keys is filled from the record; each of the eight parts is read by its resolved
            ' column name.
            Return New ReanalyzedMethodProperties With {
                    .Keys = New ReanalyzedMethodKeys With {
                    .SampleId = GetId(aDbDataRecord, mRSampleIdProperty),
                    .ParameterGroupId = GetId(aDbDataRecord, mRParameterGroupIdProperty),
                    .ParameterGroupNode = GetId(aDbDataRecord, mRParameterGroupNodeProperty),
                    .ParameterId = GetId(aDbDataRecord, mRParameterIdProperty),
                    .ParameterNode = GetId(aDbDataRecord, mRParameterNodeProperty),
                    .MethodId = GetId(aDbDataRecord, mRMethodIdProperty),
                    .MethodNode = GetId(aDbDataRecord, mRMethodNodeProperty),
                    .Reanalysis = GetId(aDbDataRecord, mRMethodReanalysisProperty)
                }
            }

        End Function

        ''' <summary>
        ''' The dictionary indexer adds or overwrites, so passing a dictionary that already holds
        ''' these names replaces their values instead of throwing.
        ''' </summary>
        Protected Overrides Sub SetKeyValuesInDictionary(aKeySet As Dictionary(Of String, Decimal), aIdSet As ReanalyzedMethodKeys)
            aKeySet(mRSampleIdProperty) = aIdSet.SampleId
            aKeySet(mRParameterGroupIdProperty) = aIdSet.ParameterGroupId
            aKeySet(mRParameterGroupNodeProperty) = aIdSet.ParameterGroupNode
            aKeySet(mRParameterIdProperty) = aIdSet.ParameterId
            aKeySet(mRParameterNodeProperty) = aIdSet.ParameterNode
            aKeySet(mRMethodIdProperty) = aIdSet.MethodId
            aKeySet(mRMethodNodeProperty) = aIdSet.MethodNode
            aKeySet(mRMethodReanalysisProperty) = aIdSet.Reanalysis
        End Sub

        Private mKeyProperties As String()
        Protected Overrides ReadOnly Property KeyProperties() As String()
            Get

                ' Built on first access and cached for the life of the instance; the order matches
                ' ExtractEntityKeys and SetKeyValuesInDictionary.
                If mKeyProperties Is Nothing Then
                    mKeyProperties = New String() {
                        mRSampleIdProperty,
                        mRParameterGroupIdProperty,
                        mRParameterGroupNodeProperty,
                        mRParameterIdProperty,
                        mRParameterNodeProperty,
                        mRMethodIdProperty,
                        mRMethodNodeProperty,
                        mRMethodReanalysisProperty
                        }
                End If

                Return mKeyProperties

            End Get
        End Property

        Protected Overrides ReadOnly Property MainEntitySelectorExpression() As Expression(Of Func(Of RnDConnection, System.Data.Entity.DbSet(Of RndvRScMe)))
            Get
                ' Expression form of the selector for the main RndvRScMe set that the joins in
                ' AddAdditionalEntitySets attach to.
                Return Function(x) x.RndvRScMe
            End Get
        End Property

        <PostSharp.Patterns.Diagnostics.Log(AttributeTargetMemberAttributes:=MulticastAttributes.UserCode, AttributeTargetTypes:="RnD.BusinessLayer.EF.DataReader.*")>
        Protected Overrides Sub AddAdditionalEntitySets(aEntityQueryBuilder As EntityQueryBuilder)
            ' In each pair the key is the joined set's member and the value is the main set's
            ' member, so a status row matches where RndvSs.SS equals RndvRScMe.SS.
            aEntityQueryBuilder.JoinEntitySet(mStatusEntitySet, EntitySetName,
                                              New Dictionary(Of String, String) From {
                    {mStatusEntityKey, mRMethodStatusProperty}})
            ' REANALYSIS is not among these seven pairs, so rows that differ only in REANALYSIS,
            ' such as reanalyses 0 and 1 of one method, join to the same RndvScMe rows.
            aEntityQueryBuilder.JoinEntitySet(mMethodEntitySet, EntitySetName,
                                              New Dictionary(Of String, String) From {
                    {mSampleIdProperty, mRSampleIdProperty},
                    {mParameterGroupIdProperty, mRParameterGroupIdProperty},
                    {mParameterGroupNodeProperty, mRParameterGroupNodeProperty},
                    {mParameterIdProperty, mRParameterIdProperty},
                    {mParameterNodeProperty, mRParameterNodeProperty},
                    {mMethodIdProperty, mRMethodIdProperty},
                    {mMethodNodeProperty, mRMethodNodeProperty}})
        End Sub

    End Class

End Namespace
