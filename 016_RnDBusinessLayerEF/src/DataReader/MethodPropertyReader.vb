' Reads rows of the RndvScMe set through the shared reader base, turning each data record into a
' seven-part method key and turning a key back into a name-to-value dictionary. Property names are
' taken from lambda expressions when the instance is created, so the columns read, the dictionary
' keys and the join fields all use the same strings. Status rows from RndvSs are joined to the
' main set by matching their SS to the method row's SS.
Imports RnD.BusinessLayer.EF.DataReader.Data
Imports RnD.Common
Imports RnD.Model.EF
Imports RnD.BusinessLayer.EF.Interfaces
Imports System.Data.Entity

Namespace DataReader
    Friend Class MethodPropertyReader
        Inherits PropertyReaderBase(Of MethodKeys, MethodProperties, RndvScMe)

#Region "Identifiers"
        ''' <summary>
        ''' Names come from Utils.GetPropertyName applied to lambdas, so renaming an entity property
        ''' changes this string instead of leaving a stale literal.
        ''' </summary>
        Private ReadOnly mSampleIdProperty As String = Utils.GetPropertyName(Of RndvScMe, System.Decimal)(Function(x) x.SC)

        Private ReadOnly mParameterGroupIdProperty As String = Utils.GetPropertyName(Of RndvScMe, System.Decimal)(Function(x) x.PG)

        Private ReadOnly mParameterGroupNodeProperty As String = Utils.GetPropertyName(Of RndvScMe, System.Decimal)(Function(x) x.PGNODE)

        Private ReadOnly mParameterIdProperty As String = Utils.GetPropertyName(Of RndvScMe, System.Decimal)(Function(x) x.PA)
        Private ReadOnly mParameterNodeProperty As String = Utils.GetPropertyName(Of RndvScMe, System.Decimal)(Function(x) x.PANODE)

        Private ReadOnly mMethodIdProperty As String = Utils.GetPropertyName(Of RndvScMe, System.Decimal)(Function(x) x.ME)
        Private ReadOnly mMethodNodeProperty As String = Utils.GetPropertyName(Of RndvScMe, System.Decimal)(Function(x) x.MENODE)
        ''' <summary>
        ''' SS is nullable on the method row but a plain Decimal on RndvSs; here it serves only as a
        ''' join field and is not part of the key.
        ''' </summary>
        Private ReadOnly mMethodStatusProperty As String = Utils.GetPropertyName(Of RndvScMe, System.Nullable(Of Decimal))(Function(x) x.SS)

        Private ReadOnly mStatusEntityKey As String = Utils.GetPropertyName(Of RndvSs, System.Decimal)(Function(x) x.SS)
        ''' <summary>
        ''' Holds the name of the RnDConnection property that exposes RndvSs, which is passed as the
        ''' set to join.
        ''' </summary>
        Private ReadOnly mStatusEntitySet As String = Utils.GetPropertyName(Of RnDConnection, DbSet(Of RndvSs))(Function(x) x.RndvSs)
#End Region
        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub
        ''' <summary>
        ''' Fills the keys field by field through GetId, using the same seven names that
        ''' KeyProperties lists. For example, the SC column feeds SampleId and MENODE feeds
        ''' MethodNode.
        ''' </summary>
        Protected Overrides Function ExtractEntityKeys(aDbDataRecord As System.Data.Common.DbDataRecord) As MethodProperties
            Dim lKeySet As New MethodProperties()
            lKeySet.Keys = New MethodKeys
            lKeySet.Keys.SampleId = GetId(aDbDataRecord, mSampleIdProperty)
            lKeySet.Keys.ParameterGroupId = GetId(aDbDataRecord, mParameterGroupIdProperty)
            lKeySet.Keys.ParameterGroupNode = GetId(aDbDataRecord, mParameterGroupNodeProperty)
            lKeySet.Keys.ParameterId = GetId(aDbDataRecord, mParameterIdProperty)
            lKeySet.Keys.ParameterNode = GetId(aDbDataRecord, mParameterNodeProperty)
            lKeySet.Keys.MethodId = GetId(aDbDataRecord, mMethodIdProperty)
            lKeySet.Keys.MethodNode = GetId(aDbDataRecord, mMethodNodeProperty)
            Return lKeySet
        End Function
        ''' <summary>
        ''' Works as the inverse of ExtractEntityKeys: it writes each key part under its property
        ''' name and overwrites any existing entry with that name.
        ''' </summary>
        Protected Overrides Sub SetKeyValuesInDictionary(aKeySet As Dictionary(Of String, Decimal), aIdSet As MethodKeys)
            aKeySet(mSampleIdProperty) = aIdSet.SampleId
            aKeySet(mParameterGroupIdProperty) = aIdSet.ParameterGroupId
            aKeySet(mParameterGroupNodeProperty) = aIdSet.ParameterGroupNode
            aKeySet(mParameterIdProperty) = aIdSet.ParameterId
            aKeySet(mParameterNodeProperty) = aIdSet.ParameterNode
            aKeySet(mMethodIdProperty) = aIdSet.MethodId
            aKeySet(mMethodNodeProperty) = aIdSet.MethodNode
        End Sub

        Protected Overrides ReadOnly Property KeyProperties As String()
            Get
                ' The array is built on first access and then reused; its order matches the field
                ' order in ExtractEntityKeys.
                If mKeyProperties Is Nothing Then
                    mKeyProperties = {mSampleIdProperty, mParameterGroupIdProperty, mParameterGroupNodeProperty,
                                      mParameterIdProperty, mParameterNodeProperty, mMethodIdProperty, mMethodNodeProperty}
                End If
                Return mKeyProperties
            End Get
        End Property

        Protected Overrides ReadOnly Property MainEntitySelectorExpression() As System.Linq.Expressions.Expression(Of System.Func(Of RnDConnection, System.Data.Entity.DbSet(Of RndvScMe)))
            Get
                Return Function(x) x.RndvScMe
            End Get
        End Property

        Protected Overrides Sub AddAdditionalEntitySets(aEntityQueryBuilder As EntityQueryBuilder)
            ' The join dictionary maps the RndvSs key SS to the method row's SS, linking each
            ' method row to its status row against EntitySetName.
            aEntityQueryBuilder.JoinEntitySet(mStatusEntitySet, EntitySetName, New Dictionary(Of String, String) From {{mStatusEntityKey, mMethodStatusProperty}})
        End Sub
    End Class
End Namespace
