''' <summary>
''' Evaluates special mathematical functions as shared members, many passing straight to System.Math
''' and the Bessel functions built from polynomial and asymptotic approximations. Jn and Yn build on
''' J0, J1, Y0 and Y1 through a three-term recurrence, so those four base functions set the accuracy
''' of every higher order. Sin, Cos and Tan take radians unchanged, while Asin, Acos and Atan pass
''' their results through FromRadianToDegree and so return degrees. The class keeps no mutable
''' state; only the two constants are shared.
''' </summary>
Public Class SpecialFunctions
    Private Const PI As Double = 3.141592653589793
    Private Const E As Double = 2.718281828459045

#Region "Hyperbolic functions"

    ''' <summary>
    ''' Because cosh is even, the code works on exp(|x|) and returns half of u plus its reciprocal.
    ''' For example, x = 0 gives u = 1 and a result of 1. When exp overflows to infinity for large
    ''' |x|, 1/u becomes 0 and the result is infinity.
    ''' </summary>
    Public Shared Function Cosh(ByVal x As Double) As Double
        Dim u As Double = x

        If u < 0 Then u = Math.Abs(x)

        u = Math.Exp(u)
        Return 0.5 * (u + (1/u))
    End Function

    ''' <summary>
    ''' Zero returns early. Otherwise the code computes from |x| and restores the sign afterwards,
    ''' because sinh is odd.
    ''' </summary>
    Public Shared Function Sinh(ByVal x As Double) As Double
        Dim u As Double

        If x = 0.0 Then Return x

        u = x
        If u < 0 Then u = Math.Abs(x)

        u = Math.Exp(u)
        Dim y As Double = 0.5 * (u - (1/u))
        If (x < 0) Then Return -y
        Return y
    End Function

    Public Shared Function Tanh(ByVal x As Double) As Double
        Return Math.Tanh(x)
    End Function

#End Region

#Region "Bessel Functions"

    ''' <summary>
    ''' Splits at |x| = 8. Below that point it returns a ratio of two polynomials in x squared. At
    ''' or above it, an amplitude falling with |x| multiplies a phase-shifted cosine and sine with
    ''' correction polynomials. Only even powers or |x| appear, so J0(-x) equals J0(x).
    ''' </summary>
    Public Shared Function J0(ByVal x As Double) As Double
        Dim ax As Double = Math.Abs(x)
        Dim z As Double, xx As Double, y As Double, ans1 As Double, ans2 As Double

        If (ax < 8.0) Then
            y = x * x
            ans1 = 57568490574.0 + y * (-13362590354.0 +
                    y * (651619640.7 + y * (-11214424.18 +
                    y * (77392.33017 + y * (-184.9052456)))))
            ans2 = 57568490411.0 + y * (1029532985.0 +
                    y * (9494680.718 + y * (59272.64853 +
                    y * (267.8532712 + y * 1.0))))
            Return ans1 / ans2
        Else
            ' z shrinks as |x| grows, so ans1 tends to 1 and the z-weighted ans2 term fades.
            z = 8.0 / ax
            y = z * z
            xx = ax - 0.785398164
            ans1 = 1.0 + y * (-0.001098628627 + y * (0.00002734510407 +
                    y * (-0.2073370639e-5 + y * 0.2093887211e-6)))
            ans2 = -0.01562499995 + y * (0.0001430488765 +
                    y * (-0.6911147651e-5 + y * (0.7621095161e-6 - y * 0.934935152e-7)))

            Return Math.Sqrt(0.636619772 / ax) * (Math.Cos(xx) * ans1 - z * Math.Sin(xx) * ans2)
        End If
    End Function

    ''' <summary>
    ''' Uses the same split as J0. In the small branch the leading factor x makes the result odd on
    ''' its own. The large branch works on |x|, so it negates the result explicitly for negative x.
    ''' </summary>
    Public Shared Function J1(ByVal x As Double) As Double
        Dim ax As Double = Math.Abs(x)
        Dim z As Double, xx As Double, y As Double, ans1 As Double, ans2 As Double, ans As Double

        If (ax < 8.0) Then
            y = x * x
            ans1 = x * (72362614232.0 + y * (-7895059235.0 + y * (242396853.1 +
                    y * (-2972611.439 + y * (15704.4826 + y * (-30.16036606))))))
            ans2 = 144725228442.0 + y * (2300535178.0 + y * (18583304.74 +
                    y * (99447.43394 + y * (376.9991397 + y * 1.0))))
            ans = ans1 / ans2
            Return ans
        Else
            z = 8.0 / ax
            xx = ax - 2.356194491
            y = z * z
            ans1 = 1.0 + y * (0.183105E-2 + y * (-0.3516396496e-4 +
                    y * (0.2457520174e-5 + y * (-0.240337019e-6))))
            ans2 = 0.04687499995 + y * (-0.2002690873e-3 +
                    y * (0.8449199096e-5 + y * (-0.88228987e-6 + y * 0.105787412e-6)))
            ans = Math.Sqrt(0.636619772 / ax) * (Math.Cos(xx) * ans1 - z * Math.Sin(xx) * ans2)
            If (x < 0) Then ans = -ans
            Return ans
        End If
    End Function

    ''' <summary>
    ''' Orders 0 and 1 delegate. For higher orders a zero argument returns 0, and otherwise the
    ''' recurrence direction is picked by comparing |x| with n.
    ''' </summary>
    Public Shared Function Jn(ByVal n As Integer, ByVal x As Double) As Double
        Dim ACCUR As Double = 40.0
        Dim BIGNO As Double = 1.0e10
        Dim BIGNI As Double = 1.0e-10

        If (n = 0) Then
            Return J0(x)
        End If

        If (n = 1) Then
            Return J1(x)
        End If

        Dim ax As Double = Math.Abs(x)
        If (ax = 0.0) Then
            Return 0.0
        Else
            Dim bjn As Double

            ' With |x| above n, the upward recurrence J(j+1) = j*(2/x)*J(j) - J(j-1) from J0 and
            ' J1 runs n-1 steps. For n = 2 it runs once and gives (2/x)*J1 - J0.
            If (ax > n) Then
                Dim tox As Double = 2.0 / ax
                Dim bjm As Double = J0(ax)
                bjn = J1(ax)
                Dim j As Integer = 1
                Do While j <= n - 1
                    Dim bjp As Double = j * tox * bjn - bjm
                    bjm = bjn
                    bjn = bjp
                    j = j + 1
                Loop
            Else
                ' Otherwise the code recurs downward from an arbitrary start of 1 at order m, so
                ' every value is off by one common factor that the final division by sum removes.
                Dim tox As Double = (2.0 / ax)
                ' The division is integer, so m is n + round(sqrt(40 * n)) rounded down to even.
                ' Example: n = 2 gives 2 + 9 = 11, so m = 10.
                Dim m As Integer = 2 * ((n + CInt(Math.Sqrt(ACCUR * n))) \ 2)
                Dim jsum As Boolean = False
                Dim bjp As Double = 0.0
                Dim bj As Double = 1.0
                Dim sum As Double = 0.0
                Dim j As Integer = m
                Do While j >= 1
                    Dim bjm As Double = j * tox * bj - bjp
                    bjp = bj
                    bj = bjm
                    ' Scaling every running value by the same tiny factor keeps the values from
                    ' overflowing and leaves the ratio bjn/sum unchanged.
                    If (Math.Abs(bj) > BIGNO) Then
                        bj = bj * BIGNI
                        bjp = bjp * BIGNI
                        bjn = bjn * BIGNI
                        sum = sum * BIGNI
                    End If

                    ' After each step bj holds order j-1, and the toggling flag adds only the even
                    ' orders, including order 0 at the end. sum then becomes J0 + 2 times the
                    ' other even orders, the normalizing identity that equals 1.
                    If (jsum) Then sum = sum + bj
                    jsum = Not jsum
                    ' At j = n, bjp still holds the unnormalized value of order n.
                    If (j = n) Then bjn = bjp
                    j = j - 1
                Loop
                sum = 2.0 * sum - bj
                bjn = bjn / sum
            End If
            ' The work above uses |x|, so odd orders are negated for negative x.
            Return If(x < 0.0 AndAlso n Mod 2 = 1, -bjn, bjn)
        End If
    End Function

    ''' <summary>
    ''' Below 8, adds a rational term to a multiple of J0(x) times ln(x). From 8 up, it uses the J0
    ''' asymptotic form with sine and cosine exchanged.
    ''' </summary>
    Public Shared Function Y0(ByVal x As Double) As Double
        Dim z As Double, xx As Double, y As Double, ans1 As Double, ans2 As Double

        If (x < 8.0) Then
            y = x * x
            ans1 = -2957821389.0 +
                   y * (7062834065.0 + y * (-512359803.6 + y * (10879881.29 +
                   y * (-86327.92757 + y * 228.4622733))))
            ans2 = 40076544269.0 +
                   y * (745249964.8 + y * (7189466.438 + y * (47447.2647 +
                   y * (226.1030244 + y * 1.0))))
            Return ans1 / ans2 + 0.636619772 * J0(x) * Math.Log(x)
        Else
            z = 8.0 / x
            y = z * z
            xx = x - 0.785398164
            ans1 = 1.0 + y * (-0.1098628627e-2 + y * (0.2734510407e-4 +
                   y * (-0.2073370639e-5 + y * 0.2093887211e-6)))
            ans2 = -0.1562499995e-1 + y * (0.1430488765e-3 +
                   y * (-0.6911147651e-5 + y * (0.7621095161e-6 +
                   y * (-0.934945152e-7))))
            Return Math.Sqrt(0.636619772 / x) * (Math.Sin(xx) * ans1 + z * Math.Cos(xx) * ans2)
        End If
    End Function

    ''' <summary>
    ''' Same structure as Y0, built on J1(x) times ln(x) minus 1/x in the small branch.
    ''' </summary>
    Public Shared Function Y1(ByVal x As Double) As Double
        Dim z As Double, xx As Double, y As Double, ans1 As Double, ans2 As Double

        If (x < 8.0) Then
            y = x * x
            ans1 = x * (-0.4900604943e13 + y * (0.127527439e13 +
                   y * (-0.5153438139e11 + y * (0.7349264551e9 +
                   y * (-0.4237922726e7 + y * 0.8511937935e4)))))
            ans2 = 0.249958057e14 + y * (0.4244419664e12 +
                   y * (0.3733650367e10 + y * (0.2245904002e8 +
                   y * (0.102042605e6 + y * (0.3549632885e3 + y)))))
            Return ans1 / ans2 + 0.636619772 * (J1(x) * Math.Log(x) - 1.0 / x)

        Else
            z = 8.0 / x
            y = z * z
            xx = x - 2.356194491
            ans1 = 1.0 + y * (0.183105e-2 + y * (-0.3516396496e-4 +
                   y * (0.2457520174e-5 + y * (-0.240337019e-6))))
            ans2 = 0.04687499995 + y * (-0.2002690873e-3 +
                   y * (0.8449199096e-5 + y * (-0.88228987e-6 +
                   y * 0.10578e-6)))
            Return Math.Sqrt(0.636619772 / x) * (Math.Sin(xx) * ans1 + z * Math.Cos(xx) * ans2)
        End If
    End Function

    ''' <summary>
    ''' Uses only upward recurrence from Y0 and Y1 over n-1 steps. For example, n = 2 gives (2/x)*Y1
    ''' - Y0.
    ''' </summary>
    Public Shared Function Yn(ByVal n As Integer, ByVal x As Double) As Double
        If (n = 0) Then
            Return Y0(x)
        End If

        If (n = 1) Then
            Return Y1(x)
        End If

        Dim tox As Double = 2.0 / x
        Dim by As Double = Y1(x)
        Dim bym As Double = Y0(x)
        Dim j As Integer = 1

        Do While j <= n - 1
            Dim byp As Double = j * tox * by - bym
            bym = by
            by = byp
            j = j + 1
        Loop

        Return by
    End Function

#End Region

#Region "Trig functions"

    Public Shared Function Sin(ByVal x As Double) As Double
        Return Math.Sin(x)
    End Function

    Public Shared Function Cos(ByVal x As Double) As Double
        Return Math.Cos(x)
    End Function

    Public Shared Function Tan(ByVal x As Double) As Double
        ' Both calls take radians, so x is in radians as well.
        Return Sin(x)/Cos(x)
    End Function

    Public Shared Function Asin(ByVal x As Double) As Double
        ' Returns degrees; for example, Asin(1) gives 90. Inputs outside -1..1 give NaN from
        ' Math.Asin.
        Return FromRadianToDegree(Math.Asin(x))
    End Function

    Public Shared Function Acos(ByVal x As Double) As Double
        Return FromRadianToDegree(Math.Acos(x))
    End Function

    Public Shared Function Atan(ByVal x As Double) As Double
        Return FromRadianToDegree(Math.Atan(x))
    End Function

    Private Shared Function FromDegreesToRadians(ByVal angle As Double) As Double
        Return angle / 180 * PI
    End Function

    Private Shared Function FromRadianToDegree(ByVal angle As Double) As Double
        ' Multiplies by 180 before dividing by PI. For example, PI/4 becomes 45.
        Return angle * 180 / PI
    End Function

#End Region

#Region "Logarithmic functions"

    Public Shared Function Log10(ByVal x As Double) As Double
        ' Pass-through to System.Math, which returns NaN for negative input and negative infinity
        ' for zero.
        Return Math.Log10(x)
    End Function

    Public Shared Function Ln(ByVal x As Double) As Double
        Return Math.Log(x)
    End Function

#End Region

#Region "Miscalleanous functions"

    Public Shared Function Exp(ByVal x As Double) As Double
        Return Math.Exp(x)
    End Function

    ''' <summary>
    ''' Pass-through, so Math.Pow decides the special cases such as a negative base with a
    ''' non-integer exponent, which yields NaN.
    ''' </summary>
    Public Shared Function Pow(ByVal x As Double, ByVal y As Double) As Double
        Return Math.Pow(x, y)
    End Function

#End Region

End Class
