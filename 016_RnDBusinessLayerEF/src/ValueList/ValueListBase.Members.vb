Imports KellermanSoftware.CompareNetObjects
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.MultiColumn
Imports RnD.BusinessLayer.EF.QueryObject
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.QueryObject
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.Model
Imports RnD.Common.Utilities
Imports RnD.Model.EF
Imports RnD.Model.EF.DataLocalization
Imports RnD.Model.EF.ExtensionMethods
Imports System.Data.Entity
Imports System.Data.Entity.Core.Metadata.Edm
Imports System.Data.Entity.Core.Objects
Imports System.Data.Entity.Infrastructure
Imports System.Globalization
Imports System.Linq.Expressions

Namespace ValueList

    ''' <summary>
    ''' Builds the query filter that selects the fixed list entries of one parent.
    ''' </summary>
    Public Delegate Function GetValueListFunction(Of TListEntity, TParentEntity)(ByVal aParentInstance As TParentEntity) As Expression(Of Func(Of TListEntity, Boolean))

    ''' <summary>
    ''' The members each kind of value list (attribute, method cell, info field) supplies, and the
    ''' state the shared code keeps per instance.
    ''' </summary>
    Partial Public MustInherit Class ValueListBase(Of TListEntity As {Class, IAuditable,
                                           IHasLanguageEntity, New},
                                              TSqlEntity As {Class,
                                              IAuditable, IEntityWithSQLValue, New},
     TParentEntity As {IHasSqlEntity(Of TSqlEntity), IHasLocalizableValue})

        ''' <summary>Names of the parent's short description and of an entry's value in audit texts.</summary>
        Private Const SHORT_DESC As String = "SHORT_DESC"
        Private Const VALUE As String = "VALUE"

        ''' <summary>Identifications (GetIdentification) of the parents whose fixed list was read from the database.</summary>
        Private mQueriedValueList As List(Of Double)

        ''' <summary>Identifications of the parents whose list translations were looked up in the database.</summary>
        Protected mQueriedValueListLang As List(Of Double)

        ''' <summary>
        ''' The version of a definition row to read for a given version: the active version, preferring
        ''' aPreferredVersion (see ObjectVersionValidator.GetActiveVersion).
        ''' </summary>
        Friend Function GetCorrectVersion(Of TEntity As {Class, IConfigurationalEntityWithVersioning})(ByVal aId As Decimal, ByVal aPreferredVersion As Decimal) As Decimal
            Return VersionValidator.GetActiveVersion(Of TEntity)(aId, aPreferredVersion)
        End Function

        ''' <summary>The kind of value list a method cell's look-up pointer names.</summary>
        Friend Function GetValueListType(ByVal aLookUpPtr As LookUpPtrMTCELL) As ValueListType
            Select Case aLookUpPtr
                Case LookUpPtrMTCELL.List
                    Return ValueListType.List
                Case LookUpPtrMTCELL.Sql
                    Return ValueListType.Sql
                Case Else
                    Return ValueListType.None
            End Select
        End Function

        ''' <summary>The kind of value list an info field's look-up pointer names.</summary>
        Friend Function GetValueListType(ByVal aLookUpPtr As LookUpPtrIE) As ValueListType
            Select Case aLookUpPtr
                Case LookUpPtrIE.List
                    Return ValueListType.List
                Case LookUpPtrIE.Sql
                    Return ValueListType.Sql
                Case Else
                    Return ValueListType.None
            End Select
        End Function

        Protected MustOverride Function GetListEntity(ByVal aParentInstance As TParentEntity, ByVal aValueListItem As ValueListBaseDTO) As TListEntity

        Protected MustOverride Function GetSqlEntity(ByVal aParentInstance As TParentEntity) As TSqlEntity

        Protected MustOverride Function GetFixedValueListExpression(ByVal aParentInstance As TParentEntity) As Expression(Of Func(Of TListEntity, Boolean))

        ''' <summary>The same filter as GetFixedValueListExpression, for entries already tracked by the context.</summary>
        Protected MustOverride Function GetFixedValueListFunc(ByVal aParentInstance As TParentEntity) As Func(Of TListEntity, Boolean)

        Protected MustOverride Function GetFixedValueListTranslations(ByVal aEntity As TParentEntity, ByVal aSequence As Decimal, ByVal aAllLang As Boolean) As List(Of ILanguageEntityHasValue)

        ''' <summary>Translations of every entry of the parent's list, keyed by entry sequence.</summary>
        Protected MustOverride Function GetAllFixedValueListTranslations(ByVal aEntity As TParentEntity) As Dictionary(Of Integer, List(Of CustomKeyValuePair(Of Integer, String)))

        Protected MustOverride Function GetFilteredFixedValueListTranslations(ByVal aParentEntity As TListEntity, ByVal aTranslations As Dictionary(Of Integer, List(Of CustomKeyValuePair(Of Integer, String)))) As List(Of CustomKeyValuePair(Of Integer, String))

        Protected MustOverride Function GetFixedValueListDefaultValue(ByVal aEntity As TParentEntity, ByVal aSequence As Decimal) As String

        Protected MustOverride Function IsFixedValueListLocalizable(ByVal aEntity As TParentEntity) As Boolean

        ''' <summary>The WHAT code written when a list is changed or removed.</summary>
        Protected MustOverride Function GetUpdatedState() As String

        ''' <summary>The WHAT code written when a list is created.</summary>
        Protected MustOverride Function GetCreatedState() As String

        ''' <summary>A number that tells one parent from another within this instance (see WasQueried).</summary>
        Protected MustOverride Function GetIdentification(ByVal aParentInstance As TParentEntity) As Double

        ''' <summary>
        ''' Copies the parent's key values (its entity key members, e.g. AU and VERSION) onto the
        ''' properties of the same name of a list or SQL entry, so the entry belongs to that parent.
        ''' </summary>
        Private Sub MapEntityKeys(Of TEntity As Class)(ByVal aEntity As TEntity, ByVal aParentInstance As TParentEntity)
            Dim lParentType As Type = ObjectContext.GetObjectType(aParentInstance.GetType())
            Dim lWorkspace As MetadataWorkspace = DirectCast(Session.Context, IObjectContextAdapter).ObjectContext.MetadataWorkspace
            lWorkspace.LoadFromAssembly(lParentType.Assembly)
            Dim lParentMetadata As EntityType = lWorkspace.GetItem(Of EntityType)(lParentType.FullName, DataSpace.OSpace)

            For Each lKey In lParentMetadata.KeyMembers
                Dim lTarget = aEntity.GetType().GetProperty(lKey.Name)
                If lTarget IsNot Nothing AndAlso lTarget.CanWrite Then
                    lTarget.SetValue(aEntity, lParentType.GetProperty(lKey.Name).GetValue(aParentInstance))
                End If
            Next
        End Sub

    End Class
End Namespace
