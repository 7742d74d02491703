''' <summary>
''' Estimates a standard deviation from a sample's range by dividing max − min by a coefficient
''' chosen from the sample size n. The constructor fills the Nm table, so it must run before
''' CalcolaSigma is called. Sizes 2 to 12 read fixed table entries, sizes 13 to 30 use linear
''' formulas, and any other size gives a coefficient of 0.
''' </summary>
Public Class Class3Sigma
    ''' <summary>
    ''' Index k holds the coefficient for a sample of k + 1 values, so n = 2 reads Nm(1).
    ''' </summary>
    Dim Nm(13) As Single
    Public Function CalcolaSigma(ByVal max As Double, ByVal min As Double, ByVal n As Integer) As Double

        Dim intervallo As Double = max - min
        Dim coefficente As Double = Me.CoeffientediStudentAt3Sigma(n)

        ' For example, with max 10, min 4 and n 15, the coefficient is 3.45 and the result is
        ' about 1.739.
        CalcolaSigma = intervallo / coefficente

    End Function
    Private Function CoeffientediStudentAt3Sigma(ByVal n As Integer) As Double
        ' https://www.itl.nist.gov/div898/handbook/eda/section3/eda3672.htm
        Select Case n
            ' Any n below 2, including zero and negative sizes, yields a coefficient of 0.
            Case Is < 2 : CoeffientediStudentAt3Sigma = 0
            Case 2
                CoeffientediStudentAt3Sigma = Nm(1)
            Case 3
                CoeffientediStudentAt3Sigma = Nm(2)
            Case 4
                CoeffientediStudentAt3Sigma = Nm(3)
            Case 5
                CoeffientediStudentAt3Sigma = Nm(4)
            Case 6
                CoeffientediStudentAt3Sigma = Nm(5)
            Case 7
                CoeffientediStudentAt3Sigma = Nm(6)
            Case 8
                CoeffientediStudentAt3Sigma = Nm(7)
            Case 9
                CoeffientediStudentAt3Sigma = Nm(8)
            Case 10
                CoeffientediStudentAt3Sigma = Nm(9)
            Case 11
                CoeffientediStudentAt3Sigma = Nm(10)
            Case 12
                CoeffientediStudentAt3Sigma = Nm(11)
            ' For n from 13 to 20, the coefficient is 3.3 + 0.05 × (n − 12), which reaches 3.7 at
            ' n = 20.
            Case Is <= 20
                Dim mint As Single = 0.05
                CoeffientediStudentAt3Sigma = 3.3 + mint * (n - 12)
            ' For n from 21 to 30, the coefficient rises by 0.04 from 3.7 and reaches 4.1 at n =
            ' 30.
            Case Is <= 30
                Dim mant As Single = 0.04
                CoeffientediStudentAt3Sigma = 3.7 + mant * (n - 20)
            Case Else
                CoeffientediStudentAt3Sigma = 0
        End Select
    End Function


    Public Sub New()

        Nm(4) = 2.3
        Nm(10) = 3.2
        Nm(11) = 3.3
        Nm(8) = 3
        Nm(13) = 4.1
        Nm(7) = 2.9
        Nm(3) = 2.1
        Nm(12) = 3.7
        Nm(1) = 1.1
        Nm(2) = 1.7
        Nm(9) = 3.1
        Nm(6) = 2.7
        Nm(5) = 2.5

    End Sub
End Class
