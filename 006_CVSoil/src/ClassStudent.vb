''' <summary>
''' Provides a fixed table of negative Student-t values filled in by the constructor, plus a Gamma
''' function for real arguments. Get_t reads the table after mapping the requested degrees of
''' freedom to a slot, so an instance must be constructed before any lookup. Gamma is independent of
''' the table. For large magnitudes it calls StirlingFormula, which uses PowerOf. Otherwise it
''' shifts the argument into [2,3) and evaluates a rational approximation there.
''' </summary>
Public Class ClassStudent
    '***************************
    'Valori di T-Student
    '***************************
    Private T(34) As Double

    Public Sub New()

        T(21) = -1.721
        T(22) = -1.717
        T(11) = -1.796
        T(27) = -1.703
        T(12) = -1.782
        T(23) = -1.714
        T(13) = -1.771
        T(28) = -1.701
        T(29) = -1.699
        T(14) = -1.761
        T(7) = -1.895
        T(8) = -1.86
        T(9) = -1.833
        T(1) = -6.314
        T(33) = -1.658
        T(17) = -1.74
        T(19) = -1.729
        T(25) = -1.708
        T(30) = -1.697
        T(31) = -1.684
        T(24) = -1.711
        T(32) = -1.671
        T(3) = -2.353
        T(18) = -1.734
        T(34) = -1.645
        T(10) = -1.812
        T(20) = -1.725
        T(26) = -1.706
        T(15) = -1.753
        T(16) = -1.746
        T(2) = -2.92
        T(4) = -2.132
        T(5) = -2.015
        T(6) = -1.943

    End Sub

    ''' <summary>
    ''' Values of n from 1 to 30 read their own slot, and 0 reads slot 1. Exactly 40, 60 and 120
    ''' read slots 31 to 33, and anything above 120 reads slot 34. Any other n, such as 35, 50 or a
    ''' negative number, returns 0.0.
    ''' </summary>
    Public Function Get_t(ByVal n As Integer) As Double
        If (n > 0 And n <= 30) Then
            Return T(n)
        ElseIf (n = 0) Then
            Return T(1)
        ElseIf (n = 40) Then
            Return T(31)
        ElseIf (n = 60) Then
            Return T(32)
        ElseIf (n = 120) Then
            Return T(33)
        ElseIf (n > 120) Then
            Return T(34)
        Else
            Return 0.0
        End If
    End Function

    Public Function Gamma(ByVal x As Double) As Double
        Dim gam, g, z As Double
        Dim m As Double
        Dim p, q As Double

        gam = 1.0

        g = Math.Abs(x)

        ' Above 33 in magnitude the Stirling series is used directly. Negative inputs go through
        ' the sine reflection and take sign -1 when their integer part is even.
        If g > 33.0 Then
            If x < 0.0 Then
                m = Int(g)

                If CLng(m) Mod 2.0 = 0 Then
                    gam = -1.0
                End If

                z = g - m
                If z > 0.5 Then
                    m = m + 1
                    z = g - m
                End If

                z = g * Math.Sin(Math.PI * z)
                z = Math.PI / (z * StirlingFormula(g))
                z = Math.Abs(z)
            Else
                z = StirlingFormula(x)
            End If

            Return gam * z
        End If

        z = 1.0
        ' This moves x down into [2,3) and accumulates the product. For x=4.5 it gives x=3.5 with
        ' z=3.5, then x=2.5 with z=8.75.
        Do While x >= 3.0
            x = x - 1
            z = z * x
        Loop

        ' Negative x is raised by dividing by each step's value. A value within 1e-9 of zero
        ' returns the small-argument approximation instead.
        Do While x < 0.0
            If (x > -0.000000001) Then
                Return z / ((1.0 + 0.577215664901533 * x) * x)
            End If
            z = z / x
            x = x + 1
        Loop

        Do While x < 2.0
            If (x < 0.000000001) Then
                Return z / ((1.0 + 0.577215664901533 * x) * x)
            End If
            z = z / x
            x = x + 1
        Loop

        ' An exact 2 needs no polynomial, since the shifted product is already the result.
        If (x = 2.0) Then
            Return z
        End If

        ' p/q is a rational approximation in x-2, which lies in [0,1) here.
        x = x - 2
        p = 0.000160119522476752
        p = 0.00119135147006586 + x * p
        p = 0.0104213797561762 + x * p
        p = 0.0476367800457137 + x * p
        p = 0.207448227648436 + x * p
        p = 0.494214826801497 + x * p
        p = 1.0 + x * p
        q = -0.000023158187332412
        q = 0.000539605580493303 + x * q
        q = -0.00445641913851797 + x * q
        q = 0.011813978522206 + x * q
        q = 0.0358236398605499 + x * q
        q = -0.234591795718243 + x * q
        q = 0.0714304917030273 + x * q
        q = 1.0 + x * q
        Return z * p / q
    End Function

    Private Function StirlingFormula(ByVal A As Double) As Double
        Dim Y, St, P As Double

        Y = 1.0 / A

        P = 0.000787311395793094
        P = -0.000229549961613378 + Y * P
        P = -0.00268132617805781 + Y * P
        P = 0.00347222221605459 + Y * P
        P = 0.0833333333333482 + Y * P
        Y = 1.0 + Y * P

        St = Math.Exp(A)

        ' For large A, A^(A-0.5) alone would overflow. Splitting it as V*V with the exponential
        ' divided in between keeps the intermediates finite.
        If (A > 143.01608) Then
            Dim V As Double = PowerOf(A, 0.5 * A - 0.25)
            St = V * (V / St)
        Else
            St = PowerOf(A, A - 0.5) / St
        End If

        St = 2.506628274631 * St * Y

        StirlingFormula = St

    End Function

    Private Function PowerOf(ByVal a As Double, ByVal b As Double) As Double
        PowerOf = (a) ^ (b)
    End Function
End Class
