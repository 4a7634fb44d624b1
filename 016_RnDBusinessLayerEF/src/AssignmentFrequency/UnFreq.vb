' Decides, for a reference date, whether a frequency rule lets a profile be assigned to a request
' or sample, and returns the verdict with the LastScheduled, LastCount and LastValue state. Two
' lookup rules check item values in the request or sample item views of Session.Context. The
' odd-request rule looks up a request record. The public Rq and Sc calendar methods forward to
' shared private rules. Each private rule first copies the incoming state into a new result and
' overwrites fields only where the rule says so. State is kept only in these parameters and
' results, so a rule that counts across calls sees history only if the caller passes the returned
' values back on the next call.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF
Imports RnD.Common.Enums.EnumExtensions
Imports System

Namespace AssignmentFrequency
    ''' <summary>
    ''' The public methods take a full frequency signature. Their bodies read only the reference
    ''' date, the last-* state and, for the lookup rules, the id and profile name.
    ''' </summary>
    Public Class UnFreq
        Inherits SessionObject

#Region " Constructors and destructors "

        ''' <summary>
        ''' Friend, so only code in this assembly can create instances; the session's Context is
        ''' what the lookup rules query.
        ''' </summary>
        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub


#End Region


#Region " Assignment frequencies "

#Region " Request Assignment frequencies "

#Region " Request Item "

        ''' <summary>
        ''' True when any item value of the request with II -99 begins with the info profile name.
        ''' LastCount, LastScheduled and LastValue come back exactly as passed in.
        ''' </summary>
        Public Function RqIcSupplier_Grade(ByVal aRequest As Decimal, ByVal aRequestTemplate As String, ByVal aRequestTemplateVersion As String, ByVal aInfoProfile As String, ByVal aInfoProfileVersion As String, ByVal aFrequencyValue As Decimal, ByVal aInvertFrequency As Boolean, ByVal aReferenceDate As Date, ByRef aLastScheduled As Date, ByRef aLastCount As Decimal, ByRef aLastValue As String) As EvaluateFrequencyResults
            Dim l_Ii = From rqii In Me.Session.Context.RndvRqIi Where rqii.II = -99 AndAlso rqii.RQ = aRequest Select rqii.IIVALUE
            ' The values are loaded with ToList first, so the StartsWith test runs in memory. It
            ' ignores case and uses the invariant culture, so a value "ABC-7" matches profile
            ' "abc". If no rows match, Any gives False.
            Return New EvaluateFrequencyResults With {.LastCount = aLastCount, .LastScheduled = aLastScheduled, .LastValue = aLastValue, .EvaluationResult = l_Ii.ToList.Where(Function(ii) ii.StartsWith(aInfoProfile, True, System.Globalization.CultureInfo.InvariantCulture)).Any}
        End Function

#End Region

#End Region

#Region " Sample Assignment frequencies"

#Region " Sample Item "

        ''' <summary>
        ''' Same test against the sample item view keyed by SC. Here LastScheduled is a nullable
        ''' value passed ByVal.
        ''' </summary>
        Public Function ScIcSupplier_Grade(ByVal aSample As Decimal, ByVal aSampleType As String, ByVal aSampleTypeVersion As String, ByVal aInfoProfile As String, ByVal aInfoProfileVersion As String, ByVal aFrequencyValue As Decimal, ByVal aInvertFrequency As Boolean, ByVal aReferenceDate As Date, ByVal aLastScheduled As Date?, ByVal aLastCount As Decimal, ByVal aLastValue As String) As EvaluateFrequencyResults
            Dim l_Ii = From scii In Me.Session.Context.RndvScIi Where scii.II = -99 AndAlso scii.SC = aSample Select scii.IIVALUE
            Return New EvaluateFrequencyResults With {.LastCount = aLastCount, .LastScheduled = aLastScheduled, .LastValue = aLastValue, .EvaluationResult = l_Ii.ToList.Where(Function(ii) ii.StartsWith(aInfoProfile, True, System.Globalization.CultureInfo.InvariantCulture)).Any}
        End Function

#End Region

#End Region

#End Region

        ''' <summary>
        ''' The request and sample calendar wrappers differ only in the name of their leading id
        ''' parameter. Both route to the same private rule, so requests and samples follow the same
        ''' schedule.
        ''' </summary>
        Public Function RqPgMax3TimesByMonth(ByVal aRequest As String, ByVal aRequestTemplate As String, ByVal aRequestTemplateVersion As String, ByVal aParameterProfile As String, ByVal aParameterProfileVersion As String, ByVal aContext As Decimal, ByVal aKey1 As String, ByVal aKey2 As String, ByVal aKey3 As String, ByVal aKey4 As String, ByVal aKey5 As String, ByVal aFrequencyValue As Decimal, ByVal aInvertFrequency As Boolean, ByVal aReferenceDate As Date, ByVal aLastScheduled As Date?, ByVal aLastCount As Decimal, ByVal aLastValue As String) As EvaluateFrequencyResults
            Return Maximum3TimesByMonth(aReferenceDate, aLastScheduled, aLastCount, aLastValue)
        End Function

        Public Function RqPgOnlyOnWorkDay(ByVal aRequest As String, ByVal aRequestTemplate As String, ByVal aRequestTemplateVersion As String, ByVal aParameterProfile As String, ByVal aParameterProfileVersion As String, ByVal aContext As Decimal, ByVal aKey1 As String, ByVal aKey2 As String, ByVal aKey3 As String, ByVal aKey4 As String, ByVal aKey5 As String, ByVal aFrequencyValue As Decimal, ByVal aInvertFrequency As Boolean, ByVal aReferenceDate As Date, ByVal aLastScheduled As Date?, ByVal aLastCount As Decimal, ByVal aLastValue As String) As EvaluateFrequencyResults
            Return OnlyOnWorkDay(aReferenceDate, aLastScheduled, aLastCount, aLastValue)
        End Function

        Public Function RqPgOnlyOnFriday(ByVal aRequest As String, ByVal aRequestTemplate As String, ByVal aRequestTemplateVersion As String, ByVal aParameterProfile As String, ByVal aParameterProfileVersion As String, ByVal aContext As Decimal, ByVal aKey1 As String, ByVal aKey2 As String, ByVal aKey3 As String, ByVal aKey4 As String, ByVal aKey5 As String, ByVal aFrequencyValue As Decimal, ByVal aInvertFrequency As Boolean, ByVal aReferenceDate As Date, ByVal aLastScheduled As Date?, ByVal aLastCount As Decimal, ByVal aLastValue As String) As EvaluateFrequencyResults
            Return OnlyOnFriday(aReferenceDate, aLastScheduled, aLastCount, aLastValue)
        End Function

        Public Function ScPgMax3TimesByMonth(ByVal aSample As String, ByVal aSampleType As String, ByVal aSampleTypeVersion As String, ByVal aParameterProfile As String, ByVal aParameterProfileVersion As String, ByVal aContext As Decimal, ByVal aKey1 As String, ByVal aKey2 As String, ByVal aKey3 As String, ByVal aKey4 As String, ByVal aKey5 As String, ByVal aFrequencyValue As Decimal, ByVal aInvertFrequency As Boolean, ByVal aReferenceDate As Date, ByVal aLastScheduled As Date?, ByVal aLastCount As Decimal, ByVal aLastValue As String) As EvaluateFrequencyResults
            Return Maximum3TimesByMonth(aReferenceDate, aLastScheduled, aLastCount, aLastValue)
        End Function

        Public Function ScPgOnlyOnWorkDay(ByVal aSample As String, ByVal aSampleType As String, ByVal aSampleTypeVersion As String, ByVal aParameterProfile As String, ByVal aParameterProfileVersion As String, ByVal aContext As Decimal, ByVal aKey1 As String, ByVal aKey2 As String, ByVal aKey3 As String, ByVal aKey4 As String, ByVal aKey5 As String, ByVal aFrequencyValue As Decimal, ByVal aInvertFrequency As Boolean, ByVal aReferenceDate As Date, ByVal aLastScheduled As Date?, ByVal aLastCount As Decimal, ByVal aLastValue As String) As EvaluateFrequencyResults
            Return OnlyOnWorkDay(aReferenceDate, aLastScheduled, aLastCount, aLastValue)
        End Function

        Public Function ScPgOnlyOnFriday(ByVal aSample As String, ByVal aSampleType As String, ByVal aSampleTypeVersion As String, ByVal aParameterProfile As String, ByVal aParameterProfileVersion As String, ByVal aContext As Decimal, ByVal aKey1 As String, ByVal aKey2 As String, ByVal aKey3 As String, ByVal aKey4 As String, ByVal aKey5 As String, ByVal aFrequencyValue As Decimal, ByVal aInvertFrequency As Boolean, ByVal aReferenceDate As Date, ByVal aLastScheduled As Date?, ByVal aLastCount As Decimal, ByVal aLastValue As String) As EvaluateFrequencyResults
            Return OnlyOnFriday(aReferenceDate, aLastScheduled, aLastCount, aLastValue)
        End Function

        ''' <summary>
        ''' The sample id is used as the key into the request view. The parity of that request
        ''' number decides the result.
        ''' </summary>
        Public Function ScPgOnlyWhenRqIsOdd(ByVal aSample As Decimal, ByVal aSampleType As String, ByVal aSampleTypeVersion As String, ByVal aParameterProfile As String, ByVal aParameterProfileVersion As String, ByVal aContext As Decimal, ByVal aKey1 As String, ByVal aKey2 As String, ByVal aKey3 As String, ByVal aKey4 As String, ByVal aKey5 As String, ByVal aFrequencyValue As Decimal, ByVal aInvertFrequency As Boolean, ByVal aReferenceDate As Date, ByVal aLastScheduled As Date?, ByVal aLastCount As Decimal, ByVal aLastValue As String) As EvaluateFrequencyResults
            Dim l_Rq As RequestRecord = Me.Session.Context.RndvRq.FindFast(Me.Session.Context, aSample)
            Dim l_EvaluateFrequencyResults As New EvaluateFrequencyResults

            If l_Rq Is Nothing Then
                Dim l_Sc As SampleSequenceRecord = Me.Session.Context.RndvSc.FindFast(Me.Session.Context, aSample)

                ' When neither a request nor a sample matches the id, the result is False and the
                ' incoming state is returned unchanged.
                If l_Sc Is Nothing Then
                    l_EvaluateFrequencyResults.EvaluationResult = False
                    l_EvaluateFrequencyResults.LastCount = aLastCount
                    l_EvaluateFrequencyResults.LastScheduled = aLastScheduled
                    l_EvaluateFrequencyResults.LastValue = aLastValue
                Else
                    Throw New NotImplementedException()
                End If
            Else
                ' Mod 10 keeps the last digit, e.g. RQ 1237 gives 7, which is odd, so the profile
                ' is assigned.
                Dim l_LastDigit As Decimal = l_Rq.RQ Mod 10

                ' The digit goes to IsOdd as text, and IsOdd converts it back to Integer.
                l_EvaluateFrequencyResults = IsOdd(l_LastDigit.ToString(), aReferenceDate, aLastScheduled, aLastCount, aLastValue)
            End If

            Return l_EvaluateFrequencyResults
        End Function

        ''' <summary>
        ''' Allows at most three positive results per calendar month. The month is identified by a
        ''' numeric key stored in LastValue, and LastCount counts the calls within that month.
        ''' </summary>
        Private Function Maximum3TimesByMonth(ByVal aReferenceDate As Date, ByVal aLastScheduled As Date?, ByVal aLastCount As Decimal, ByVal aLastValue As String) As EvaluateFrequencyResults
            ' Year*100+month gives each calendar month its own integer key, and keys rise in time
            ' order.
            Dim l_ReferenceDate As Integer = aReferenceDate.Year * 100 + aReferenceDate.Month
            ' A Nothing or empty LastValue counts as 0. That never equals a key from a positive
            ' year, so the first call always starts a new month. A non-numeric LastValue makes
            ' Convert.ToInt32 throw.
            Dim l_LastValue As Integer = Convert.ToInt32(If(String.IsNullOrEmpty(aLastValue), "0", aLastValue))
            Dim l_EvaluateFrequencyResults As New EvaluateFrequencyResults
            ' Starts from the caller's state so the rejecting branch can return it with only the
            ' count changed.
            l_EvaluateFrequencyResults.LastCount = aLastCount
            l_EvaluateFrequencyResults.LastScheduled = aLastScheduled
            l_EvaluateFrequencyResults.LastValue = aLastValue

            ' The month has changed, or there is no history: the counter restarts at 1, the new
            ' key is stored and the date is scheduled.
            If Not l_LastValue = l_ReferenceDate Then
                l_EvaluateFrequencyResults.LastCount = 1
                l_EvaluateFrequencyResults.LastValue = l_ReferenceDate.ToString
                l_EvaluateFrequencyResults.LastScheduled = aReferenceDate
                l_EvaluateFrequencyResults.EvaluationResult = True
            Else
                ' With the same month key, counts 1 and 2 still pass and move to 2 and 3. At 3 the
                ' call fails and the count becomes 4. The count keeps rising on rejected calls,
                ' but LastScheduled keeps its last accepted date.
                If aLastCount >= 3 Then
                    l_EvaluateFrequencyResults.LastCount = aLastCount + 1
                    l_EvaluateFrequencyResults.EvaluationResult = False
                Else
                    l_EvaluateFrequencyResults.LastCount = aLastCount + 1
                    l_EvaluateFrequencyResults.LastScheduled = aReferenceDate
                    l_EvaluateFrequencyResults.EvaluationResult = True
                End If
            End If

            Return l_EvaluateFrequencyResults
        End Function

        ''' <summary>
        ''' Passes Monday to Friday and fails Saturday and Sunday. LastCount and LastValue are
        ''' always returned as passed in.
        ''' </summary>
        Private Function OnlyOnWorkDay(ByVal aReferenceDate As Date, ByVal aLastScheduled As Date?, ByVal aLastCount As Decimal, ByVal aLastValue As String) As EvaluateFrequencyResults
            Dim l_EvaluateFrequencyResults As New EvaluateFrequencyResults
            l_EvaluateFrequencyResults.LastCount = aLastCount
            l_EvaluateFrequencyResults.LastScheduled = aLastScheduled
            l_EvaluateFrequencyResults.LastValue = aLastValue

            ' Checks the weekday of the reference date only; the time of day does not affect the
            ' result.
            If {DayOfWeek.Monday, DayOfWeek.Tuesday, DayOfWeek.Wednesday, DayOfWeek.Thursday, DayOfWeek.Friday}.Contains(aReferenceDate.DayOfWeek) Then
                l_EvaluateFrequencyResults.LastScheduled = aReferenceDate
                l_EvaluateFrequencyResults.EvaluationResult = True
            Else
                l_EvaluateFrequencyResults.EvaluationResult = False
            End If

            Return l_EvaluateFrequencyResults
        End Function

        ''' <summary>
        ''' Passes only when the reference date falls on a Friday. On a pass, only LastScheduled is
        ''' moved to that date.
        ''' </summary>
        Private Function OnlyOnFriday(ByVal aReferenceDate As Date, ByVal aLastScheduled As Date?, ByVal aLastCount As Decimal, ByVal aLastValue As String) As EvaluateFrequencyResults
            Dim l_EvaluateFrequencyResults As New EvaluateFrequencyResults
            l_EvaluateFrequencyResults.LastCount = aLastCount
            l_EvaluateFrequencyResults.LastScheduled = aLastScheduled
            l_EvaluateFrequencyResults.LastValue = aLastValue

            If aReferenceDate.DayOfWeek = DayOfWeek.Friday Then
                l_EvaluateFrequencyResults.LastScheduled = aReferenceDate
                l_EvaluateFrequencyResults.EvaluationResult = True
            Else
                l_EvaluateFrequencyResults.EvaluationResult = False
            End If

            Return l_EvaluateFrequencyResults
        End Function

        ''' <summary>
        ''' Takes the digit as a string. An even value, zero included, fails with the state
        ''' unchanged. An odd value stores the reference date as LastScheduled and the digit as
        ''' LastValue.
        ''' </summary>
        Private Function IsOdd(ByVal aLastDigit As String, ByVal aReferenceDate As Date, ByVal aLastScheduled As Date?, ByVal aLastCount As Decimal, ByVal aLastValue As String) As EvaluateFrequencyResults
            Dim l_EvaluateFrequencyResults As New EvaluateFrequencyResults
            l_EvaluateFrequencyResults.LastCount = aLastCount
            l_EvaluateFrequencyResults.LastScheduled = aLastScheduled
            l_EvaluateFrequencyResults.LastValue = aLastValue

            ' A negative digit such as -7 gives -1 from Mod 2, which is not 0, so it still counts
            ' as odd.
            If CType(aLastDigit, Integer) Mod 2 = 0 Then
                l_EvaluateFrequencyResults.EvaluationResult = False
            Else
                l_EvaluateFrequencyResults.LastScheduled = aReferenceDate
                l_EvaluateFrequencyResults.LastValue = aLastDigit
                l_EvaluateFrequencyResults.EvaluationResult = True
            End If

            Return l_EvaluateFrequencyResults
        End Function

    End Class

End Namespace
