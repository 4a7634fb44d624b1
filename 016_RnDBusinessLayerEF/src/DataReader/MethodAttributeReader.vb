' Reads method attribute rows from the RndvScMeAu set of an RnDConnection by filling in the key
' layout that ChildEntityReaderBase asks for. Each row is identified by seven decimal keys:
' sample, parameter group and its node, parameter and its node, and method and its node. The key
' column names are resolved once per instance. They are then shared by record extraction,
' dictionary filling, the key list and the row matcher, so all four places must name the same
' seven columns. The attribute id and value columns are handed to the base as the child entity's
' id and value.
Imports System.Data.Common
Imports System.Data.Entity
Imports RnD.Common
Imports RnD.BusinessLayer.EF.DataReader
Imports RnD.BusinessLayer.EF.DataReader.Data
Imports RnD.Model.EF
Imports RnD.BusinessLayer.EF.Interfaces


Namespace DataReader
    Class MethodAttributeReader
        Inherits ChildEntityReaderBase(Of MethodKeys, MethodAttrs, RndvScMeAu)

#Region " Methods "
        ''' <summary>
        ''' The session is passed straight to the base, and the only other state this class keeps is
        ''' its column-name fields.
        ''' </summary>
        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

#End Region

#Region " Impl "

        ''' <summary>
        ''' Builds a MethodAttrs that holds only the seven keys read from the record; attribute ids
        ''' and values are not set here.
        ''' </summary>
        Protected Overrides Function ExtractEntityKeys(ByVal aDbDataRecord As DbDataRecord) As MethodAttrs

            Dim lKeys As New MethodAttrs()

            lKeys.Keys = New MethodKeys()

            lKeys.Keys.SampleId = GetId(aDbDataRecord, mSampleIdProperty)

            lKeys.Keys.ParameterGroupId = GetId(aDbDataRecord, mParameterGroupIdProperty)

            lKeys.Keys.ParameterGroupNode = GetId(aDbDataRecord, mParameterGroupNodeProperty)

            lKeys.Keys.ParameterId = GetId(aDbDataRecord, mParameterIdProperty)

            lKeys.Keys.ParameterNode = GetId(aDbDataRecord, mParameterNodeProperty)

            lKeys.Keys.MethodId = GetId(aDbDataRecord, mMethodIdProperty)

            lKeys.Keys.MethodNode = GetId(aDbDataRecord, mMethodNodeProperty)

            Return lKeys
        End Function

        ''' <summary>
        ''' Writes the keys under the same column names used for reading, so a name already in the
        ''' dictionary is overwritten rather than raising a duplicate-key error.
        ''' </summary>
        Protected Overrides Sub SetKeyValuesInDictionary(ByVal aKeySet As System.Collections.Generic.Dictionary(Of String, Decimal), ByVal aIdSet As MethodKeys)
            aKeySet(mSampleIdProperty) = aIdSet.SampleId
            aKeySet(mParameterGroupIdProperty) = aIdSet.ParameterGroupId
            aKeySet(mParameterGroupNodeProperty) = aIdSet.ParameterGroupNode
            aKeySet(mParameterIdProperty) = aIdSet.ParameterId
            aKeySet(mParameterNodeProperty) = aIdSet.ParameterNode
            aKeySet(mMethodIdProperty) = aIdSet.MethodId
            aKeySet(mMethodNodeProperty) = aIdSet.MethodNode
        End Sub


        ''' <summary>
        ''' Built on first access and then reused, listing the columns in the same order that
        ''' ExtractEntityKeys reads them.
        ''' </summary>
        Protected Overrides ReadOnly Property KeyProperties() As String()
            Get
                If mKeyProperties Is Nothing Then

                    mKeyProperties = New String() {mSampleIdProperty, mParameterGroupIdProperty, mParameterGroupNodeProperty, mParameterIdProperty, mParameterNodeProperty, mMethodIdProperty, mMethodNodeProperty}
                End If
                Return mKeyProperties
            End Get
        End Property

        ''' <summary>
        ''' Names the RndvScMeAu set of the connection as the source of the main entity rows.
        ''' </summary>
        Protected Overrides ReadOnly Property MainEntitySelectorExpression() As System.Linq.Expressions.Expression(Of System.Func(Of RnDConnection, System.Data.Entity.DbSet(Of RndvScMeAu)))
            Get
                Return Function(x) x.RndvScMeAu
            End Get
        End Property

        ''' <summary>
        ''' All seven key values are read from the record before the lambda is built, so the
        ''' returned predicate compares against captured values and does not touch the record when
        ''' it later runs. For example, a record with SC 5 matches an item only if its SampleId is 5
        ''' and the other six keys are equal too.
        ''' </summary>
        Protected Overrides Function GetDataItemSelector(aDbDataRecord As System.Data.Common.DbDataRecord) As System.Func(Of MethodAttrs, Boolean)
            Dim xSampleId = GetId(aDbDataRecord, mSampleIdProperty)
            Dim xParameterGroupId = GetId(aDbDataRecord, mParameterGroupIdProperty)
            Dim xParameterGroupNode = GetId(aDbDataRecord, mParameterGroupNodeProperty)
            Dim xParameterId = GetId(aDbDataRecord, mParameterIdProperty)
            Dim xParameterNode = GetId(aDbDataRecord, mParameterNodeProperty)
            Dim xMethodId = GetId(aDbDataRecord, mMethodIdProperty)
            Dim xMethodNode = GetId(aDbDataRecord, mMethodNodeProperty)

            Return Function(x) x.Keys.SampleId = xSampleId _
                               AndAlso x.Keys.ParameterGroupId = xParameterGroupId _
                               AndAlso x.Keys.ParameterGroupNode = xParameterGroupNode _
                               AndAlso x.Keys.ParameterId = xParameterId _
                               AndAlso x.Keys.ParameterNode = xParameterNode _
                               AndAlso x.Keys.MethodId = xMethodId _
                               AndAlso x.Keys.MethodNode = xMethodNode
        End Function

        ''' <summary>
        ''' Points the base at the AU column as the attribute identifier.
        ''' </summary>
        Protected Overrides ReadOnly Property ChildEntityIdProperty() As String
            Get
                Return mMethodAttributeIdProperty
            End Get
        End Property

        ''' <summary>
        ''' Points the base at the VALUE column as the attribute's content.
        ''' </summary>
        Protected Overrides ReadOnly Property ChildEntityValueProperty() As String
            Get
                Return mMethodAttributeValueProperty
            End Get
        End Property

#End Region

#Region " Private "

        ''' <summary>
        ''' Each name comes from Utils.GetLocalizedPropertyName applied to a selector on RndvScMeAu,
        ''' so the strings follow the model properties instead of being typed by hand.
        ''' </summary>
        Private ReadOnly mSampleIdProperty As String = Utils.GetLocalizedPropertyName(Of RndvScMeAu, Decimal)(Function(x) x.SC)

        Private ReadOnly mParameterGroupIdProperty As String = Utils.GetLocalizedPropertyName(Of RndvScMeAu, Decimal)(Function(x) x.PG)

        Private ReadOnly mParameterGroupNodeProperty As String = Utils.GetLocalizedPropertyName(Of RndvScMeAu, Decimal)(Function(x) x.PGNODE)

        Private ReadOnly mParameterIdProperty As String = Utils.GetLocalizedPropertyName(Of RndvScMeAu, Decimal)(Function(x) x.PA)

        Private ReadOnly mParameterNodeProperty As String = Utils.GetLocalizedPropertyName(Of RndvScMeAu, Decimal)(Function(x) x.PANODE)

        Private ReadOnly mMethodIdProperty As String = Utils.GetLocalizedPropertyName(Of RndvScMeAu, Decimal)(Function(x) x.ME)

        Private ReadOnly mMethodNodeProperty As String = Utils.GetLocalizedPropertyName(Of RndvScMeAu, Decimal)(Function(x) x.MENODE)

        Private ReadOnly mMethodAttributeIdProperty As String = Utils.GetLocalizedPropertyName(Of RndvScMeAu, Decimal)(Function(x) x.AU)

        ''' <summary>
        ''' VALUE is read as String, while every key and the AU column are Decimal, matching the
        ''' Dictionary(Of String, Decimal) used for key sets.
        ''' </summary>
        Private ReadOnly mMethodAttributeValueProperty As String = Utils.GetLocalizedPropertyName(Of RndvScMeAu, String)(Function(x) x.VALUE)

#End Region
    End Class
End Namespace
