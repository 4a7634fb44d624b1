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
            Return (Connection.RndvEvRules.Where((Function(x) (x.CONDITION IsNot Nothing) AndAlso (x.AF IsNot Nothing) AndAlso ((x.OBJECT_TP Is Nothing) OrElse (x.OBJECT_TP.Equals(ObjectType))))).ToList())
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
