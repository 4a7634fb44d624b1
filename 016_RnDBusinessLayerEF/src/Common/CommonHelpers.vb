Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF.ExtensionMethods
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports System.Collections.Concurrent
Imports System.Runtime.CompilerServices
Imports PostSharp.Patterns.Diagnostics
Imports RnD.BusinessLayer.EF.Constants

Namespace Common
Partial Public NotInheritable Class ThreadSafeCache
    Partial Friend NotInheritable Class ConnectionHolder
        Public Connection As RnDConnection
        Public SsFrom As Decimal
        Friend Function LoadBySsFrom(aSs As Decimal) As List(Of RndvLcTr)
            Return (Connection.RndvLcTr.Where(Function(x) x.SS_FROM = SsFrom).ToList())
        End Function
    End Class
    Friend NotInheritable Class FilteredProjection(Of TResult, TSource)
        Public Source As IQueryable(Of TSource)
        Public Predicate As Func(Of IEntityWithLifecycle, TSource, Expression(Of Func(Of TSource, Boolean)))
        Public Lifecycle As IEntityWithLifecycle
        Public Selector As Expression(Of Func(Of TSource, TResult))
        Friend Function Project(x As String) As IEnumerable(Of Object)
            Return (Source.Where(Predicate.Invoke(Lifecycle, Nothing)).Select(Selector).ToList())
        End Function
    End Class
    Friend NotInheritable Class EvRulesLookup
        Public Connection As RnDConnection
        Public ObjectType As String
        Friend Function Load(aKey As String) As List(Of RndvEvRules)
            Return LoadRules()
        End Function
        Friend Function LoadRules() As List(Of RndvEvRules)
            ' Rules without a CONDITION or AF are always left out, and a rule with no OBJECT_TP
            ' applies to every object type.
            Return (Connection.RndvEvRules.Where(Function(x) (x.CONDITION IsNot Nothing) AndAlso (x.AF IsNot Nothing) AndAlso ((x.OBJECT_TP Is Nothing) OrElse (x.OBJECT_TP.Equals(ObjectType)))).ToList())
        End Function
    End Class
    Friend NotInheritable Class LifecycleMatcher
        Public Entity As IEntityWithLifecycle
        Friend Function Matches(lLifeCycleTransition As RndvLcTr) As Boolean
            ' Comparing nullable values gives Nothing when a side is Nothing, and
            ' GetValueOrDefault turns that into False, so a transition with any missing field
            ' never matches.
            Return ((lLifeCycleTransition.LC = Entity.LC) AndAlso (lLifeCycleTransition.VERSION = Entity.LC_VERSION) AndAlso (lLifeCycleTransition.SS_FROM = New Decimal(1000002))).GetValueOrDefault()
        End Function
    End Class
    Friend NotInheritable Class DecimalCaptureOne
        Public Amount As Decimal
    End Class
    Friend NotInheritable Class DecimalCaptureTwo
        Public Amount As Decimal
    End Class
    Friend NotInheritable Class DecimalCaptureThree
        Public Amount As Decimal
    End Class
    Friend NotInheritable Class DecimalCaptureFour
        Public Amount As Decimal
    End Class
    Friend NotInheritable Class DecimalCaptureFive
        Public Amount As Decimal
    End Class
    Friend NotInheritable Class DecimalCaptureSix
        Public Amount As Decimal
    End Class
    Friend NotInheritable Class DecimalCaptureSeven
        Public Amount As Decimal
    End Class
    Friend NotInheritable Class DecimalCaptureEight
        Public Amount As Decimal
    End Class
    Friend NotInheritable Class DecimalCaptureNine
        Public Amount As Decimal
    End Class
    Friend NotInheritable Class DecimalCaptureTen
        Public Amount As Decimal
    End Class
    Friend NotInheritable Class DecimalCaptureEleven
        Public Amount As Decimal
    End Class
    Friend NotInheritable Class DecimalCaptureTwelve
        Public Amount As Decimal
    End Class
    Friend NotInheritable Class DecimalCaptureThirteen
        Public Amount As Decimal
    End Class
    ''' <summary>
    ''' Looks up the cached versions of one object (GetOrAddVersions).
    ''' </summary>
    Private NotInheritable Class VersionCollectionQuery
        Public Identifier As VersionCollectionIdentifier
        Public Versions As IQueryable(Of CommonVersionColumns)
        Friend Function IsSameCollectionKey(x As KeyValuePair(Of VersionCollectionIdentifier, List(Of CommonVersionColumns))) As Boolean
            Return x.Key.ObjectType = Identifier.ObjectType AndAlso x.Key.ObjectId = Identifier.ObjectId
        End Function
        Friend Function IsSameCollectionEntry(x As KeyValuePair(Of VersionCollectionIdentifier, List(Of CommonVersionColumns))) As Boolean
            Return IsSameCollectionKey(x)
        End Function
        Friend Function LoadVersionColumns(aKey As VersionCollectionIdentifier) As List(Of CommonVersionColumns)
            Return Versions.ToList()
        End Function
    End Class
    Private NotInheritable Class LayoutLookupContext
        Public ShortDescription As String
        Public Context2 As RnDConnection
        ''' <summary>
        ''' The details of the active layout with this short description.
        ''' </summary>
        Friend Function LoadDetailsByShortDesc(aShortDescription As String) As List(Of RndvLyDetails)
            Return Context2.RndvLy.Where(Function(x) x.SHORT_DESC = aShortDescription AndAlso x.ACTIVE = NullableBool.Yes).SelectMany(Function(x) x.RndvLyDetails).ToList()
        End Function
    End Class
    Private NotInheritable Class NavigationPropertyLookupContext
        Public Target As Object
        ''' <summary>
        ''' Navigation properties are the overridable ones (EF proxies override them).
        ''' </summary>
        Friend Function GetVirtualPropertyNamesFor(aTypeName As String) As IEnumerable(Of String)
            Return Target.GetType().GetProperties().Where(Function(p) p.GetGetMethod() IsNot Nothing AndAlso p.GetGetMethod().IsVirtual AndAlso Not p.GetGetMethod().IsFinal).Select(Function(p) p.Name).ToList()
        End Function
    End Class
    Private NotInheritable Class ObjectLookup
        Public ObjectType As Global.RnD.Common.Enums.ObjectType
        Public Connection As RnDConnection
        Friend Function FindObject(aObjectType As Global.RnD.Common.Enums.ObjectType) As RndvObjects
            Return ThreadSafeCache.FindObject(Connection, aObjectType)
        End Function
    End Class
    Private NotInheritable Class InfoFieldLookup
        Public InfoField As Global.RnD.BusinessLayer.Interfaces.Model.InfoFieldDTO
        Public Connection As RnDConnection
        Friend Function GetInfoFieldEntity(aInfoField As Global.RnD.BusinessLayer.Interfaces.Model.InfoFieldDTO) As RndvIe
            Return ThreadSafeCache.GetInfoFieldEntity(Connection, aInfoField)
        End Function
    End Class
    Private NotInheritable Class LuLookupContext
        Public LuName As String
        Public LuStringValue As String
        Public Connection As RnDConnection
        Friend Function GetLuNumValue(aKey As LuIdentifier) As Double?
            Return ThreadSafeCache.GetLuNumValue(Connection, aKey.FormatValue, aKey.TextValue)
        End Function
    End Class
    Private NotInheritable Class LcVersionLookup
        Public LcValue As Decimal?
        Public Connection As RnDConnection
        Friend Function GetLcVersion(aLcValue As Decimal?) As Decimal
            Return ThreadSafeCache.GetLcVersion(Connection, aLcValue)
        End Function
    End Class
    Private NotInheritable Class ParameterKeyMatcher
        Public Parameter As Global.RnD.BusinessLayer.EF.Stubs.ParameterStub
        Public Connection As RnDConnection
        Friend Function MatchesParameterKey(x As KeyValuePair(Of Global.RnD.BusinessLayer.EF.Stubs.ParameterStub, List(Of Global.RnD.BusinessLayer.EF.Stubs.ParameterProfileParameterDefinitionAttributeStub))) As Boolean
            Return ThreadSafeCache.MatchesParameterKey(x, Parameter)
        End Function
        Friend Function MatchesParameterKeyChecked(x As KeyValuePair(Of Global.RnD.BusinessLayer.EF.Stubs.ParameterStub, List(Of Global.RnD.BusinessLayer.EF.Stubs.ParameterProfileParameterDefinitionAttributeStub))) As Boolean
            Return ThreadSafeCache.MatchesParameterKeyChecked(x, Parameter)
        End Function
        ''' <summary>
        ''' The attributes of the parameter definition in the parameter's profile (group), profile
        ''' version and context keys. Unused context keys are stored as a single space.
        ''' </summary>
        Friend Function GetParameterAttributes(aParameter As Global.RnD.BusinessLayer.EF.Stubs.ParameterStub) As List(Of Global.RnD.BusinessLayer.EF.Stubs.ParameterProfileParameterDefinitionAttributeStub)
            Dim lKey1 = If(String.IsNullOrEmpty(aParameter.ContextKey1), " ", aParameter.ContextKey1)
            Dim lKey2 = If(String.IsNullOrEmpty(aParameter.ContextKey2), " ", aParameter.ContextKey2)
            Dim lKey3 = If(String.IsNullOrEmpty(aParameter.ContextKey3), " ", aParameter.ContextKey3)
            Dim lKey4 = If(String.IsNullOrEmpty(aParameter.ContextKey4), " ", aParameter.ContextKey4)
            Dim lKey5 = If(String.IsNullOrEmpty(aParameter.ContextKey5), " ", aParameter.ContextKey5)
            Dim lPp = aParameter.ParameterGroup.Value
            Dim lPpVersion = aParameter.ParameterProfileVersion.Value
            Dim lPr = aParameter.ParameterDefinition.Value
            Dim lPrVersion = aParameter.ParameterDefinitionVersion.Value
            Dim lContext = aParameter.Context
            Return Connection.RndvPpPrAu.AsNoTracking().Where(Function(x) x.PP = lPp AndAlso x.VERSION = lPpVersion AndAlso x.CONTEXT = lContext AndAlso
                                                                  x.CONTEXT_KEY1 = lKey1 AndAlso x.CONTEXT_KEY2 = lKey2 AndAlso x.CONTEXT_KEY3 = lKey3 AndAlso x.CONTEXT_KEY4 = lKey4 AndAlso x.CONTEXT_KEY5 = lKey5 AndAlso
                                                                  x.PR = lPr AndAlso x.PR_VERSION = lPrVersion).ToList().
                Select(Function(x) New Global.RnD.BusinessLayer.EF.Stubs.ParameterProfileParameterDefinitionAttributeStub With {
                    .PR = x.PR, .PR_VERSION = x.PR_VERSION, .AU = x.AU, .AU_VERSION = x.AU_VERSION, .AUSEQ = x.AUSEQ,
                    .PPPR_PR = x.PR, .PPPR_PR_VERSION = x.PR_VERSION, .RndvPR_VERSION = x.PR_VERSION, .RndvAU_VERSION = x.AU_VERSION, .VALUE = x.VALUE}).ToList()
        End Function
    End Class
    Private NotInheritable Class AttributeKeyMatcher
        Public Parameter As Global.RnD.BusinessLayer.EF.Stubs.ParameterStub
        Public Connection As RnDConnection
        Friend Function MatchesAttributeKey(x As KeyValuePair(Of Global.RnD.BusinessLayer.EF.Stubs.ParameterStub, List(Of Global.RnD.BusinessLayer.EF.Stubs.ParameterAttributesStub))) As Boolean
            Return ThreadSafeCache.MatchesAttributeKey(x, Parameter)
        End Function
        Friend Function MatchesAttributeKeyChecked(x As KeyValuePair(Of Global.RnD.BusinessLayer.EF.Stubs.ParameterStub, List(Of Global.RnD.BusinessLayer.EF.Stubs.ParameterAttributesStub))) As Boolean
            Return ThreadSafeCache.MatchesAttributeKeyChecked(x, Parameter)
        End Function
        ''' <summary>
        ''' The attributes of the parameter's definition and definition version.
        ''' </summary>
        Friend Function GetAttributes(aParameter As Global.RnD.BusinessLayer.EF.Stubs.ParameterStub) As List(Of Global.RnD.BusinessLayer.EF.Stubs.ParameterAttributesStub)
            Dim lPr = aParameter.ParameterDefinition.Value
            Dim lPrVersion = aParameter.ParameterDefinitionVersion.Value
            Return Connection.RndvPrAu.AsNoTracking().Where(Function(x) x.PR = lPr AndAlso x.VERSION = lPrVersion).ToList().
                Select(Function(x) New Global.RnD.BusinessLayer.EF.Stubs.ParameterAttributesStub With {
                    .Attribute = x.AU, .AttributeVersion = x.AU_VERSION, .AttributeSequence = x.AUSEQ, .Value = x.VALUE,
                    .ParameterDefinition = x.PR, .ParameterDefinitionVersion = x.VERSION, .PRVersion = x.VERSION, .AUVersion = x.AU_VERSION}).ToList()
        End Function
    End Class
    Private NotInheritable Class EquipmentFullDtoLookupContext
        Public EquipmentId As Decimal
        Public EquipmentVersion As Decimal
        Public Factory As Global.RnD.BusinessLayer.EF.Factory.BusinessObjectFactory
        Friend Function MapEquipmentFromKey(aKey As ConfigurationalObjectIdentifier) As Global.RnD.BusinessLayer.Interfaces.Model.EquipmentFullDTO
            Return LoadEquipmentFull(Factory, EquipmentId, EquipmentVersion)
        End Function
    End Class
    Private NotInheritable Class EquipmentUsedLookupContext
        Public ScMeEntity As RndvScMe
        ''' <summary>
        ''' The same method of the same sample: sample, parameter group, parameter and method with
        ''' their nodes.
        ''' </summary>
        Friend Function MatchesKey(x As RndvScMe) As Boolean
            Return x.SC = ScMeEntity.SC AndAlso x.PG = ScMeEntity.PG AndAlso x.PGNODE = ScMeEntity.PGNODE AndAlso
                   x.PA = ScMeEntity.PA AndAlso x.PANODE = ScMeEntity.PANODE AndAlso x.[ME] = ScMeEntity.[ME] AndAlso x.MENODE = ScMeEntity.MENODE
        End Function
    End Class
    Private NotInheritable Class SampleFullDtoLookupContext
        Public _sampleId As Decimal
        Public _factory As Global.RnD.BusinessLayer.EF.Factory.BusinessObjectFactory
        Public _cachedSample As Global.RnD.BusinessLayer.Interfaces.Model.SampleFullDTO
        ''' <summary>
        ''' A sample handed in by the caller is stored as it is; otherwise the factory loads it.
        ''' </summary>
        Friend Function LoadSampleFor(aSampleId As Decimal) As Global.RnD.BusinessLayer.Interfaces.Model.SampleFullDTO
            Return If(_cachedSample, _factory.Sample.GetFull(_sampleId))
        End Function
    End Class
End Class

''' <summary>
''' Implementation of IEqualityComparer to define a comparer when comparing two collections
''' for Duplicate in Logic tier
''' </summary>
Public Class RndvLcTrComparer
    Implements IEqualityComparer(Of RndvLcTr)

    <Log> _
    Public Function Equals(ByVal x As RndvLcTr, ByVal y As RndvLcTr) As Boolean _
         Implements System.Collections.Generic.IEqualityComparer(Of RndvLcTr).Equals


        ' All five fields must match; two transitions between the same statuses with different
        ' TR_NO stay separate.
        If x.LC = y.LC AndAlso x.VERSION = y.VERSION AndAlso x.SS_FROM = y.SS_FROM AndAlso _
            x.SS_TO = y.SS_TO AndAlso x.TR_NO = y.TR_NO Then
            Return True
        End If
        Return False
    End Function

    Public Function GetHashCode(ByVal obj As RndvLcTr) As Integer _
        Implements System.Collections.Generic.IEqualityComparer(Of RndvLcTr).GetHashCode
        ' The hash is built from the same five fields that Equals compares, so equal transitions
        ' land in the same bucket for Distinct and similar calls. The fixed culture keeps the
        ' decimal text the same on every thread.
        Return _
            String.Format(CustomConstants.Culture, "{0}, {1}, {2}, {3}, {4}", obj.LC, obj.VERSION, obj.SS_FROM, obj.SS_TO, _
                          obj.TR_NO).GetHashCode()
    End Function
End Class

''' <summary>
''' Implementation of IEqualityComparer to define a comparer when comparing two collections
''' for Duplicate in Logic tier
''' </summary>
Public Class RndvIpIeComparer
    Implements IEqualityComparer(Of RndvIpIe)

    <Log> _
    Public Function Equals(ByVal x As RndvIpIe, ByVal y As RndvIpIe) As Boolean _
        Implements System.Collections.Generic.IEqualityComparer(Of RndvIpIe).Equals

        ' A link is identified by IP, IE and VERSION only; any other field may differ between
        ' duplicates.
        If x.IP = y.IP AndAlso x.IE = y.IE AndAlso x.VERSION = y.VERSION Then
            Return True
        End If
        Return False
    End Function

    <Log> _
    Public Function GetHashCode(ByVal obj As RndvIpIe) As Integer _
        Implements System.Collections.Generic.IEqualityComparer(Of RndvIpIe).GetHashCode
        ' Built from the same three fields as Equals, in a fixed culture, so equal links hash
        ' alike.
        Return _
            String.Format(CustomConstants.Culture, "{0}, {1}, {2}", obj.IP, obj.IE, obj.VERSION).GetHashCode()
    End Function
End Class

''' <summary>
''' Identifies an transition between two statuses. Contains only the needed fields.
''' </summary>
Public Class LifecycleTransitionsIdentifier
    Public Property Lifecycle As Decimal?
    Public Property LifecycleVersion As Decimal?
    Public Property Status As Decimal?
End Class

''' <summary>
''' Represents a combination of lookuli_value fields
''' </summary>
Public Class LuIdentifier
    Public Property FormatValue As String
    Public Property TextValue As String
End Class


''' <summary>
''' Helps to identify certain attributes
''' </summary>
Public Class AttributeHelper
    'Path to Attribute
    Public PathIds As Decimal()
    'Information to attribute
    Public AttributeId As Decimal
    Public AttributeVersion As Decimal
    Public Value As String
    Public Comment As String
End Class

''' <summary>
''' A Counter Object
''' </summary>
Public Class ObjectCounter
    Private ReadOnly mSession As ISession(Of RnDConnection)

    ''' <summary>
    ''' CTor
    ''' </summary>
    Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
        mSession = aSession
    End Sub

    ''' <summary>
    ''' Returns the Entity from the table RNDV_UC_OBJECT_COUNTER or Nothing if not found
    ''' </summary>
    <Log> _
    Public Function GetObjectCounter(aObjectType As String, aObjectId As String) As RndvUcObjectCounter
        Return mSession.Context.RndvUcObjectCounter.FindFast(mSession.Context, aObjectType, aObjectId)

    End Function

    ''' <summary>
    ''' This should be called while filling Cache if the object has been modified previously(excluded) or if the object already exists in the table with  
    ''' INTEGRATION or DkOpS as counter property (included).
    ''' I can either insert the Actual Value for the type of object or just store the increment from actual(full life)
    ''' value. In case of Object Version greated than 1.There will be no entry added to table. I assume that when there are imported new versions of an object
    ''' DB table is cleaned(but I better do not assume this) and the counter starts from 0 for the new versions.
    ''' </summary>
    <Log> _
    Public Sub AddObjectCounter(aObjectType As String, aObjectId As String, aSequenceType As String)
        'Either insert the Actual Value for the type of object or just store the increment from the actual value
        Dim lValue As Decimal
        ' A "[Rq]Seq0" sequence starts counting at 0, every other sequence type at 1.
        If aSequenceType = "[Rq]Seq0" Then
            lValue = 0
        Else
            lValue = 1
        End If
        mSession.Context.RndvUcObjectCounter.AddFast(mSession.Context, New RndvUcObjectCounter With {.OBJECT_TP = aObjectType, .OBJECT_ID = aObjectId, .OBJECT_COUNTER = lValue})
    End Sub

    ''' <summary>
    ''' Gets the First Value from the Sequence for multiple lines in Init tables.
    ''' </summary>
    Public Function GetNextValue_forInitCounter(aObjectType As String, aObjectId As String, aSequenceType As String, numberOfObjects As Decimal) As Decimal
        ' This uses the same start rule as AddObjectCounter, so the first value for Init rows
        ' matches what a new counter row would hold.
        If aSequenceType = "[Rq]Seq0" Then
            Return 0
        Else
            Return 1
        End If

    End Function

    ''' <summary>
    ''' This new counter will be stored in the DB table when a Code Mask Sequence is used before Cache filling.
    ''' aTotalCounter is the amount of Docs/Items that have a value for this cd_mask in the Docs Cache.
    ''' </summary>
    <Log> _
    Public Sub AddNewCounterForCodeMask(aObjectType As String, aObjectId As String, aSequenceType As String, aTotalCounter As Decimal)
        ' The total is stored as given, so with 5 documents already using the mask the next
        ' UseCounter returns 5.
        mSession.Context.RndvUcObjectCounter.AddFast(mSession.Context, New RndvUcObjectCounter With {.OBJECT_TP = aObjectType, .OBJECT_ID = aObjectId, .OBJECT_COUNTER = aTotalCounter})
    End Sub

    ''' <summary>
    ''' Returns the actual Counter for that Object Type and Property or Null if not found.
    ''' </summary>
    <Log> _
    Public Function GetCounter(aObjectType As String, aObjectId As String) As Decimal?
        Dim lObjectCounter = mSession.Context.RndvUcObjectCounter.FindFast(mSession.Context, aObjectType, aObjectId)
        If lObjectCounter IsNot Nothing Then
            ' Returns the stored value without changing it, so repeated calls give the same number
            ' until UseCounter runs.
            Return lObjectCounter.OBJECT_COUNTER
        End If
        ' Nothing means no row exists, which is different from a counter that holds 0.
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the increased value of the Counter and increases it by 1 afterwards or nothing if not found.
    ''' </summary>
    <Log> _
    Public Function UseCounter(aObjectType As String, aObjectId As String) As Decimal?
        ' Stays Nothing when no counter row exists; no row is created in that case.
        Dim lResult As Decimal? = Nothing
        Dim lObjectCounter = mSession.Context.RndvUcObjectCounter.FindFast(mSession.Context, aObjectType, aObjectId)
        If lObjectCounter IsNot Nothing Then
            lResult = lObjectCounter.OBJECT_COUNTER
            ' The value returned is the one before the increment: a stored 1 returns 1 and leaves
            ' 2, so the first code uses the start value. Nothing is saved here; only the entity
            ' object changes.
            lObjectCounter.OBJECT_COUNTER += 1
        End If

        Return lResult
    End Function

    ''' <summary>
    '''  This is to be called when  I have to create Integration Codes for all i.e.XPLANTS, XPLANT Items, Best Practices, (Items' BOM...) so the counter
    '''  is configured as 'INTEGRATED'or 'DIVISION x'. It increases  Counter for Object type and Level.
    ''' </summary>
    Public Sub InsertCounter(aObjectType As String, aObjectId As String, aSequenceType As String)
        ' The counter row must already exist; when FindFast returns Nothing the next assignment
        ' throws instead of creating a row.
        Dim lCounter As RndvUcObjectCounter = GetObjectCounter(aObjectType, aObjectId)

        ' The counter is reset to its start value, not increased, so later UseCounter calls
        ' restart from 0 or 1.
        If aSequenceType = "[Rq]Seq0" Then
            lCounter.OBJECT_COUNTER = 0
        Else
            lCounter.OBJECT_COUNTER = 1
        End If

    End Sub
End Class
End Namespace
