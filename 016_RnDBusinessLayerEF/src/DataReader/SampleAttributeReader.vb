' Reads sample attribute rows from RndvScAu as child entries of a sample through
' ChildEntityReaderBase, with the sample id SC as the only key part. Column names come from
' Utils.GetLocalizedPropertyName. ExtractEntityKeys and GetDataItemSelector both get the sample id
' from a record through GetSampleId, so a record and the item built for it agree on that id.
' ChildEntityIdProperty and ChildEntityValueProperty name the AU and VALUE columns that carry each
' attribute.
Imports System.Linq.Expressions
Imports System.Data.Common
Imports System.Globalization
Imports RnD.BusinessLayer.EF.DataReader.Data
Imports RnD.Common
Imports RnD.Model.EF
Imports PostSharp.Aspects
Imports PostSharp.Extensibility

Namespace DataReader
    Friend Class SampleAttributeReader
        Inherits ChildEntityReaderBase(Of SampleKeys, SampleAttrs, RndvScAu)

        Public Sub New(aSession As BusinessLayer.EF.Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' These localized names serve both as record column names in GetSampleId and as dictionary
        ''' keys in SetKeyValuesInDictionary.
        ''' </summary>
        Private ReadOnly mSampleKeyProperty As String = Utils.GetLocalizedPropertyName(Of RndvScAu, Decimal)(Function(x) x.SC)
        Private ReadOnly mAttributeIdProperty As String = Utils.GetLocalizedPropertyName(Of RndvScAu, Decimal)(Function(x) x.AU)
        Private ReadOnly mAttributeValueProperty As String = Utils.GetLocalizedPropertyName(Of RndvScAu, String)(Function(x) x.VALUE)

        <PostSharp.Patterns.Diagnostics.Log(AttributeTargetMemberAttributes:=MulticastAttributes.UserCode, AttributeTargetTypes:="RnD.BusinessLayer.EF.DataReader.*")>
        Protected Overrides Function ExtractEntityKeys(aDbDataRecord As DbDataRecord) As SampleAttrs
            ' Only the sample key is set here; attribute ids and values are given separately
            ' through ChildEntityIdProperty and ChildEntityValueProperty.
            Return New SampleAttrs With {
                    .Keys = New SampleKeys With {
                    .SampleId = GetSampleId(aDbDataRecord)
                }
            }
        End Function

        Protected Overrides Sub SetKeyValuesInDictionary(aKeySet As Dictionary(Of String, Decimal), aIdSet As SampleKeys)
            aKeySet(mSampleKeyProperty) = aIdSet.SampleId
        End Sub

        Private mKeyProperties As String()
        Protected Overrides ReadOnly Property KeyProperties() As String()
            Get

                ' Cached after first access; a one-element array, since the sample id is the whole
                ' key.
                If mKeyProperties Is Nothing Then
                    mKeyProperties = New String() {
                        mSampleKeyProperty
                        }
                End If

                Return mKeyProperties

            End Get
        End Property

        Protected Overrides ReadOnly Property MainEntitySelectorExpression() As Expression(Of Func(Of RnDConnection, System.Data.Entity.DbSet(Of RndvScAu)))
            Get
                Return Function(x) x.RndvScAu
            End Get
        End Property

        Protected Overrides ReadOnly Property ChildEntityIdProperty() As String
            Get
                Return mAttributeIdProperty
            End Get
        End Property

        Protected Overrides ReadOnly Property ChildEntityValueProperty() As String
            Get
                Return mAttributeValueProperty
            End Get
        End Property

        ''' <summary>
        ''' The id is read once into a local and captured, so a record with SC 1001 yields a
        ''' predicate that is true only for items whose SampleId is 1001.
        ''' </summary>
        Protected Overrides Function GetDataItemSelector(aDbDataRecord As System.Data.Common.DbDataRecord) As System.Func(Of SampleAttrs, Boolean)
            Dim sampleId = GetSampleId(aDbDataRecord)
            Return Function(x) x.Keys.SampleId = sampleId
        End Function

        <PostSharp.Patterns.Diagnostics.Log(AttributeTargetMemberAttributes:=MulticastAttributes.UserCode, AttributeTargetTypes:="RnD.BusinessLayer.EF.DataReader.*")>
        Private Function GetSampleId(aDbDataRecord As DbDataRecord) As Decimal
            ' InvariantCulture makes a string value such as "12.5" parse the same under any thread
            ' culture; a DBNull value cannot be converted and throws InvalidCastException.
            Return Convert.ToDecimal(aDbDataRecord(mSampleKeyProperty), CultureInfo.InvariantCulture)
        End Function

    End Class
End Namespace
