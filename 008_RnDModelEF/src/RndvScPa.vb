' Adds behaviour to RndvScPa on top of its stored columns: it creates the related collections,
' maps interface members onto the columns, and adds language-aware SHORT_DESC, DESCRIPTION and
' VALUE properties. Each of the three text properties checks whether a language update delegate is
' set. With a delegate, reads use the COMPUTED copy and writes go to the delegate. Without one,
' reads and writes use the MAIN copy. Every write refreshes the COMPUTED copy and turns blank text
' into Nothing. Access rights and language rows are handed out as new lists built from the
' underlying collections.
Imports System.ComponentModel.DataAnnotations
Imports RnD.Model.EF.Enums
Imports RnD.Common.Enums
Imports System.ComponentModel
Imports RnD.Common

<Attributes.ObjectType(ObjectType.Parameter, 59)>
<Attributes.HistoryTable(GetType(RndvScPaHs))>
<Attributes.HistoryDetails(GetType(RndvScPaHsDetails))>
Partial Public Class RndvScPa
    Inherits BaseEntity
    Implements Common.Interfaces.IHasValueF
    Implements Common.Interfaces.IEntityWithUnit
    Implements Common.Interfaces.IUiSynchronizable, Common.Interfaces.IEntityWithAccessRights, Common.Interfaces.IHasLocalizableValue,
        Common.Interfaces.IHasDescriptions, Common.Interfaces.IHasParentLanguageEntity, Common.Interfaces.IHasNodeNumber,
        Common.Interfaces.IEntityWithLifecycle, Common.History.IAuditable, Common.Interfaces.IHasAuditableEntity,
        Common.Interfaces.IEntityWithExecDates, Common.Interfaces.IDeactivatableEntity, Common.Interfaces.IStatusChangingEntity, Common.Interfaces.IEntityWithLastComment
    Implements Common.Interfaces.IEventRules

#Region "Constructors"
    ''' <summary>
    ''' Resets the lifecycle path so it is rebuilt on first read, and gives each related collection
    ''' an empty HashSet.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' for LIFECYCLEs
        mLifeCycleEvaluationPath = Nothing

        ' -XML-MERGE-MARKER-NEW-INSTANCE-

        RndvScMes = New HashSet(Of RndvScMe)
        ' HashSet ignores an entity that is added twice.
        RndvScPaAc = New HashSet(Of RndvScPaAc)
        RndvScPaDc = New HashSet(Of RndvScPaDc)
        RndvChDpPa = New HashSet(Of RndvChDpPa)
        RndvScPaLang = New HashSet(Of RndvScPaLang)
        RndvRScPa = New HashSet(Of RndvRScPa)
    End Sub
#End Region

#Region "Internals for IEntityWithAccessRights"
    ''' <summary>
    ''' Hidden interface member that forwards to AR, so interface callers go through the same text
    ''' conversion.
    ''' </summary>
    Private Property ArIEntityWithAccessRights As Common.Enums.AccessRight Implements Common.Interfaces.IEntityWithAccessRights.AccessRight
        Get
            Return AR
        End Get
        Set(value As Common.Enums.AccessRight)
            AR = value
        End Set
    End Property

    ''' <summary>
    ''' Returns a new list on each call, so adding to it does not change RndvScPaAc.
    ''' </summary>
    Private ReadOnly Property AccessRightsIEntityWithAccessRights As IEnumerable(Of Common.Interfaces.IAccessRightEntity) Implements Common.Interfaces.IEntityWithAccessRights.AccessRights
        Get
            Return RndvScPaAc.Cast(Of Common.Interfaces.IAccessRightEntity).ToList
        End Get
    End Property
#End Region

#Region "Language objects"
    ''' <summary>
    ''' Language lookups fall back to the parent RndvPr, which is Nothing until it is set or loaded.
    ''' </summary>
    Private ReadOnly Property IHasParentLanguageEntity_ParentView As Common.Interfaces.IHasLanguageEntity Implements Common.Interfaces.IHasParentLanguageEntity.ParentView
        Get
            Return RndvPr
        End Get
    End Property

    ''' <summary>
    ''' Pairs RndvScPaLang.PA_SHORT_DESC with RndvPrLang.SHORT_DESC and DESCRIPTION with
    ''' DESCRIPTION, keyed by the runtime type name; the dictionary argument is built on every call
    ''' before the lookup runs.
    ''' </summary>
    Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) Implements Common.Interfaces.IHasParentLanguageEntity.LocalizablePropertyNameMapping
        Get
            ' -XML-MERGE-MARKER-MAPPING-START
            Return Global.RnD.Common.MetaData.LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType().Name,
                    New Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) From {
                        {GetType(Global.RnD.Model.EF.RndvScPaLang).GetProperty("PA_SHORT_DESC"), GetType(Global.RnD.Model.EF.RndvPrLang).GetProperty("SHORT_DESC")},
                        {GetType(Global.RnD.Model.EF.RndvScPaLang).GetProperty("DESCRIPTION"), GetType(Global.RnD.Model.EF.RndvPrLang).GetProperty("DESCRIPTION")}
                    })
            ' -XML-MERGE-MARKER-MAPPING-END 
        End Get
    End Property
#End Region

#Region "To define SHORT_DESC, DESCRIPTION and VALUE"
    ''' <summary>
    ''' Set from outside; whether it is Nothing decides which copy the three text properties read
    ''' and write.
    ''' </summary>
    <Attributes.IgnoreSerialization>
    Private Property AddLanguageInstanceDelegate As Common.Interfaces.AddLanguageInstance Implements Common.Interfaces.IHasLanguageEntity.UpdateLanguageInstanceDelegate

    ''' <summary>
    ''' Snapshot list of the language rows; adding to it leaves RndvScPaLang unchanged, so new rows
    ''' go through AttachLanguageEntity.
    ''' </summary>
    Friend ReadOnly Property LanguageView As ICollection(Of Common.Interfaces.ILanguageEntity) Implements Common.Interfaces.IHasLanguageEntity.LanguageView
        Get
            Return RndvScPaLang.Cast(Of Common.Interfaces.ILanguageEntity).ToList
        End Get
    End Property
    ''' <summary>
    ''' Appends a language instance to the neutral instance language extensions (<see cref="RnD.Common.Interfaces.IHasLanguageEntity.LanguageView"/>)
    ''' only used for localizations which are NOT present in the DB (during projection/automapping) 
    ''' </summary>
    ''' <param name="aLangEntity"></param>
    ''' <remarks></remarks>
    Friend Sub AttachLanguageEntity(aLangEntity As Common.Interfaces.ILanguageEntity) Implements Common.Interfaces.IHasLanguageEntity.AttachLanguageEntity
        ' Nothing is ignored; any other entity must be a RndvScPaLang, or the add into the typed
        ' set fails.
        If aLangEntity IsNot Nothing Then
            RndvScPaLang.Add(aLangEntity)
        End If
    End Sub

#Region "To define SHORT_DESC"
    ' The PA_SHORT_DESC column under its own name; SHORT_DESC reads and writes it.
    Public Property PA_SHORT_DESC As String
        Get
            ' Same value as SHORT_DESC in both directions.
            Return SHORT_DESC
        End Get
        Set(value As String)
            SHORT_DESC = value
        End Set
    End Property
    ''' <summary>
    ''' Example: with no delegate, assigning "abc" sets MAIN and COMPUTED to "abc" and reads return
    ''' MAIN; once a delegate is set, reads return COMPUTED.
    ''' </summary>
    <Attributes.IgnoreTrack>
    Public Property SHORT_DESC As String Implements Common.Interfaces.IHasDescriptions.SHORT_DESC
        Get
            '-> For DESCRIPTIONs
            If CType(Me, Common.Interfaces.IHasLanguageEntity).UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return PA_SHORT_DESC_COMPUTED
            Else
                Return PA_SHORT_DESC_MAIN
            End If
        End Get
        Set(value As String)
            ' Blank or whitespace-only text is stored as Nothing, so "  " and "" read back as
            ' Nothing.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing

            '-> For DESCRIPTIONs
            If CType(Me, Common.Interfaces.IHasLanguageEntity).UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' The delegate receives the PA_SHORT_DESC property info, the text and this entity;
                ' Single throws if no cached property, or more than one, has that name.
                CType(Me, Common.Interfaces.IHasLanguageEntity).UpdateLanguageInstanceDelegate.Invoke(
                    CType(Common.MetaData.LanguageMetadataCache.LocalizableProperties("RndvScPa").Single(Function(x) x.Name = "PA_SHORT_DESC"), Reflection.PropertyInfo), value, Me
                                                                                                      )
            Else
                PA_SHORT_DESC_MAIN = value
            End If
            ' Runs in both branches, so COMPUTED always holds the last assigned text.
            PA_SHORT_DESC_COMPUTED = value
        End Set
    End Property
#End Region
#Region "To define DESCRIPTION"
    ''' <summary>
    ''' Same delegate-or-MAIN rule as SHORT_DESC, over DESCRIPTION_COMPUTED and DESCRIPTION_MAIN.
    ''' </summary>
    Public Property DESCRIPTION As String Implements Common.Interfaces.IHasDescriptions.DESCRIPTION
        Get
            '-> For DESCRIPTIONs
            If CType(Me, Common.Interfaces.IHasLanguageEntity).UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return DESCRIPTION_COMPUTED
            Else
                Return DESCRIPTION_MAIN
            End If
        End Get
        Set(value As String)
            ' Blank input is normalised to Nothing before either branch.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing

            '-> For DESCRIPTIONs
            If CType(Me, Common.Interfaces.IHasLanguageEntity).UpdateLanguageInstanceDelegate IsNot Nothing Then
                CType(Me, Common.Interfaces.IHasLanguageEntity).UpdateLanguageInstanceDelegate.Invoke(
                    CType(Common.MetaData.LanguageMetadataCache.LocalizableProperties("RndvScPa").Single(Function(x) x.Name = "DESCRIPTION"), Reflection.PropertyInfo), value, Me
                                                                                                      )
            Else
                DESCRIPTION_MAIN = value
            End If
            DESCRIPTION_COMPUTED = value
        End Set
    End Property
#End Region

#Region "To define VALUE"
    ' Temp
    ' In order to offer the Value property here instead of in BUR, 
    ' the property can not be defined it in the partial class outside of the EDMX model, because of the XML merger.
    ' Therefore we offer as temp solution a additional property which must then be copied into EDMX and to BUR (and language class) 

    Private Property VALUE_S_COMPUTED_TEMP As String = VALUE_S_COMPUTED
    ' The VALUE_S column under its own name; VALUE reads and writes it.
    Public Property VALUE_S As String
        Get
            ' Same value as VALUE in both directions.
            Return VALUE
        End Get
        Set(value As String)
            VALUE = value
        End Set
    End Property
    ''' <summary>
    ''' Reads VALUE_S_COMPUTED_TEMP rather than VALUE_S_COMPUTED while a delegate is set; the
    ''' VALUE_S_COMPUTED setter keeps the two equal.
    ''' </summary>
    <Attributes.IgnoreTrack>
    Public Property VALUE As String Implements Common.Interfaces.IHasLocalizableValue.VALUE
        Get
            '-> For VALUEs
            If CType(Me, Common.Interfaces.IHasLanguageEntity).UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return VALUE_S_COMPUTED_TEMP
            Else
                Return VALUE_S_MAIN
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then value = Nothing

            '-> For VALUEs
            If CType(Me, Common.Interfaces.IHasLanguageEntity).UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Looks up the cached property named VALUE_S, not VALUE, so the delegate sees the
                ' column's property.
                CType(Me, Common.Interfaces.IHasLanguageEntity).UpdateLanguageInstanceDelegate.Invoke(
                    CType(Common.MetaData.LanguageMetadataCache.LocalizableProperties("RndvScPa").Single(Function(x) x.Name = "VALUE_S"), Reflection.PropertyInfo), value, Me
                                                                                                      )
            Else
                VALUE_S_MAIN = value
            End If
            ' Updates only the temporary copy, not VALUE_S_COMPUTED, so the two can differ after
            ' this write.
            VALUE_S_COMPUTED_TEMP = value
        End Set
    End Property
#End Region
#End Region

#Region "To define FORMAT"
    ''' <summary>
    ''' Read-only view of FORMAT for IEntityWithFormat.
    ''' </summary>
    Private ReadOnly Property FORMATOrIEntityWithFormat As String Implements Common.Interfaces.IEntityWithFormat.Format
        Get
            Return FORMAT
        End Get
    End Property
#End Region

#Region "To define NODE_NUMBER"
    ''' <summary>
    ''' Reads and writes PANODE, the last key part, so assigning it changes the entity key.
    ''' </summary>
    Public Property NodeNumber As Decimal Implements Common.Interfaces.IHasNodeNumber.NodeNumber
        Get
            Return PANODE
        End Get
        Set(value As Decimal)
            PANODE = value
        End Set
    End Property
#End Region


    ''' <summary>
    ''' Read-only view of UNIT for IEntityWithUnit.
    ''' </summary>
    Private ReadOnly Property UnitIEntityWithUnit As String Implements Common.Interfaces.IEntityWithUnit.Unit
        Get
            Return UNIT
        End Get
    End Property

    ''' <summary>
    ''' Forwards both ways to VALUE_F, so it shares that field.
    ''' </summary>
    Private Property VALUE_FOrIHasValueF As Double? Implements Common.Interfaces.IHasValueF.VALUE_F
        Get
            Return VALUE_F
        End Get
        Set(value As Double?)
            VALUE_F = value
        End Set
    End Property

    ''' <summary>
    ''' The text comes from RnDConnection.GetStringFunction.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

    ' -XML-MERGE-MARKER-END 'Namespace RnD.Model.EF|Public Partial Class RndvScPa 
End Class
