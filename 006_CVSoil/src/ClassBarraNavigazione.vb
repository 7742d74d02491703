''' <summary>
''' Gathers saved project paths for a fixed list of programs and offers two helpers: a lookup that
''' turns a unit string into a description, and a recursive expression evaluator. The constructor
''' fills KEY_REG first, then reads one saved path per entry and keeps only existing files in
''' Programmi, so that order is required. Evaluate splits a formula at its loosest top-level
''' operator and calls itself on each side, using Fact for factorials. The unit lookup shares no
''' state with the rest.
''' </summary>
Public Class ClassBarraNavigazione

    ''' <summary>
    ''' Application names passed to GetSetting; bounds 0 To 36 give 37 entries, matching the
    ''' constructor loop.
    ''' </summary>
    Dim KEY_REG(0 To 36) As String

#Region "Sviluppo"
    ''' <summary>
    ''' Smaller values bind more loosely, and Evaluate splits at the smallest one found; None is the
    ''' highest value and means no operator was seen.
    ''' </summary>
    Private Enum Precedence
        None = 11  '--- Legal values for the graph precedence levels.
        Unary = 10
        Power = 9
        Times = 8
        Div = 7
        IntDiv = 6
        Modulus = 5
        Plus = 4
    End Enum
#End Region

    Private Structure Prog
        Public Nome As String
        Public path As String
    End Structure

    ''' <summary>
    ''' Boxed Prog values in KEY_REG order, filled only by the constructor.
    ''' </summary>
    Dim Programmi As ArrayList
    Private m_Primatives As System.Collections.Hashtable

    Public Sub New()

        KEY_REG(0) = "Cammino Critico Soil 2020"
        KEY_REG(1) = "New Project"
        KEY_REG(2) = "Geocam 2020"
        KEY_REG(3) = "New Project"
        KEY_REG(4) = "Pali 2020"
        KEY_REG(5) = "New Project"
        KEY_REG(6) = "Versant 2020"
        KEY_REG(7) = "New Project"
        KEY_REG(8) = "Pozzi 2020"
        KEY_REG(9) = "New Project"
        KEY_REG(10) = "Consol Soil 2020"
        KEY_REG(11) = "New Project"
        KEY_REG(12) = "Deep 2020"
        KEY_REG(13) = "New Project"
        KEY_REG(14) = "Zeli 2020"
        KEY_REG(15) = "New Project"
        KEY_REG(16) = "Mantellate 2020"
        KEY_REG(17) = "New Project"
        KEY_REG(18) = "Wall 2020"
        KEY_REG(19) = "New Project"
        KEY_REG(20) = "SLOPE ROCK 2020"
        KEY_REG(21) = "New Project"
        KEY_REG(22) = "Anchor Panel 2020"
        KEY_REG(23) = "New Project"
        KEY_REG(24) = "Shoring 2020"
        KEY_REG(25) = "New Project"
        KEY_REG(26) = "Fondazioni Trincea 2020"
        KEY_REG(27) = "New Project"
        KEY_REG(28) = "Docks soil 2020"
        KEY_REG(29) = "New Project"
        KEY_REG(30) = "Mix Design Soil 2020"
        KEY_REG(31) = "New Project"
        KEY_REG(32) = "Anchor Earth 2020"
        KEY_REG(33) = "New Project"
        KEY_REG(34) = "Winkler 2020"
        KEY_REG(35) = "New Project"
        KEY_REG(36) = "gSection 2020"

        Programmi = New ArrayList

        ' Each name is read with section and key both "New Project" and an empty default;
        ' File.Exists is False for an empty string, so unset names add nothing. No duplicate check
        ' is made: a path read under several names is added once per name.
        For C = 0 To 36
            Dim P As String = GetSetting(KEY_REG(C), "New Project", "New Project", "")
            If IO.File.Exists(P) Then
                Dim nome_s As String = IO.Path.GetFileNameWithoutExtension(P)
                Dim s_Prog As New Prog
                s_Prog.Nome = nome_s
                s_Prog.path = P
                Programmi.Add(s_Prog)
            End If
        Next

    End Sub


    ''' <summary>
    ''' Returns the description for the first pattern found in A, or an empty string if none
    ''' matches. Order decides ties: "t/m3 9.81" gives "Specific gravity" because "t/m3" is tested
    ''' first.
    ''' </summary>
    Public Function BarraStato_TxtInfo_Change(A As String) As String

        Dim Res As String = ""

        ' Lowercasing makes matching case-insensitive, e.g. "T [°C]" hits the "°c" test; InStr is
        ' 1-based, so > 0 means found.
        A = LCase(A)

        If InStr(A, "t/m3") > 0 Then
            Res = "Specific gravity"
        ElseIf InStr(A, "9.81") > 0 Then
            Res = "Natural gravity"
        ElseIf InStr(A, "kpa") > 0 Then
            Res = "Pressure, stress"
        ElseIf InStr(A, "mm/h") > 0 Then

            Res = "Rate of precipitation"
        ElseIf InStr(A, "ton/m2") > 0 Then
            Res = "Stress"
        ElseIf InStr(A, "ton/m^3") > 0 Then
            Res = "Conc. peso volume"
        ElseIf InStr(A, "°c") > 0 Then
            Res = "Temperature"
        ElseIf InStr(A, "m/s2") > 0 Then
            Res = "Acceleration"
        ElseIf InStr(A, "m/sec2") > 0 Then

            Res = "Acceleration"
        ElseIf InStr(A, "n/mm2") > 0 Then
            Res = "Stress"
        ElseIf InStr(A, "ton^2/m^4") > 0 Then
            Res = "Moment of inertia"
        ElseIf InStr(A, "kg/cm2") > 0 Then
            Res = "Stress"
        ElseIf InStr(A, "kg/cm^3") > 0 Then
            Res = "Weight, conc. peso"
        ElseIf InStr(A, "kg/cm3") > 0 Then
            Res = "Weight, conc. peso"

        ElseIf InStr(A, "kg/cm³") > 0 Then
            Res = "Weight, conc. peso"

        End If

        Return Res

    End Function


    ''' <summary>
    ''' Finds the top-level operator with the lowest precedence, evaluates both sides by recursion
    ''' and combines them. Handles + - * / \ % ^, unary signs, parentheses, sin, cos, tan, sqrt and
    ''' fact; throws FormatException on unbalanced parentheses or unparsable text.
    ''' </summary>
    Private Function Evaluate(ByVal formula As String) As Double

        ' Remove all spaces from the formula.
        Dim expression As String = formula.Replace(" ", "")

        ' Get the length of the string.
        Dim expr_len As Integer = Len(expression)
        ' An empty string, including an empty side of a split, gives 0: "5-" evaluates as 5 - 0 =
        ' 5.
        If expr_len = 0 Then
            Evaluate = 0
            Exit Function
        End If

        ' See if there is an enclosing outer parenthesis.
        ' Find first character not bracketed by parentheses 
        ' and determine level of parentheses.
        ' Start by assuming the string is bracketed.
        Dim starts_with_bracket As Boolean = True
        Dim i As Integer = 0
        Dim ch As String = ""

        ' Starts above every operator value, so the first eligible operator replaces it.
        Dim best_precedence As Precedence = Precedence.None

        Dim new_op_pos As Integer
        Dim level As Integer = 0
        ' Only level-0 characters are split candidates, so in "(2+3)*4" only the '*' at index 5
        ' counts.
        For i = 0 To expr_len - 1
            ' Get the next character.
            ch = expression.Substring(i, 1)

            ' Assume this character does not change the level.
            Dim new_level As Boolean = False

            ' Adjust the level.
            If ch = " " Then
                ' Skip spaces.
            ElseIf ch = "(" Then
                level += 1
                new_level = True
            ElseIf ch = ")" Then
                level -= 1
                new_level = False
                ' A close parenthesis with no matching open one fails here at once; an unclosed
                ' open one is caught after the loop.
                If level < 0 Then Throw New FormatException("Unbalanced close paraenthesis in (" & formula & ")")
            ElseIf level = 0 AndAlso (ch = "^" Or ch = "*" Or ch = "/" Or ch = "\" Or ch = "%" Or ch = "+" Or ch = "-") Then

                ' See if we already are doing addition,
                ' subraction or unary minus.
                ' If so, give them higher precedence.
                Select Case ch
                    Case "^"
                        ' The >= test lets a later operator of equal precedence replace an earlier
                        ' one, so the rightmost wins and chains group left: "8-3-2" splits at the
                        ' second '-' into (8-3)-2 = 3. A tighter operator never replaces a looser
                        ' one, so "2+3*4" splits at '+' giving 2 + 12 = 14.
                        If best_precedence >= Precedence.Power Then
                            best_precedence = Precedence.Power
                            new_op_pos = i
                        End If
                    Case "*", "/"
                        If best_precedence >= Precedence.Times Then
                            best_precedence = Precedence.Times
                            new_op_pos = i
                        End If
                    Case "\"
                        If best_precedence >= Precedence.IntDiv Then
                            best_precedence = Precedence.IntDiv
                            new_op_pos = i
                        End If
                    Case "%"
                        If best_precedence >= Precedence.Modulus Then
                            best_precedence = Precedence.Modulus
                            new_op_pos = i
                        End If
                    Case "+", "-"
                        ' starts_with_bracket is True at index 0, so a leading sign is no split
                        ' point: "-5+2" splits at '+', the left "-5" is later handled as unary
                        ' minus, giving -3.
                        If Not starts_with_bracket And best_precedence >= Precedence.Plus Then
                            best_precedence = Precedence.Plus
                            new_op_pos = i
                        End If
                End Select
            End If

            ' Remember whether this character opened a new level.
            starts_with_bracket = new_level
        Next i

        ' See if we found an operator not bracketed
        ' by parentheses.
        If level <> 0 Then Throw New FormatException("Unbalanced parentheses in (" & formula & ")")

        Dim left_operand As String
        Dim right_operand As String
        Dim operator_ As String

        ' With no top-level operator the text falls through to the parenthesis, sign, function and
        ' number checks; "(2+3)" is unwrapped to "2+3" and gives 5.
        If best_precedence < Precedence.None Then
            ' We found an operator. Split the expression 
            ' into two pieces and evaluate them.
            left_operand = expression.Substring(0, new_op_pos)
            right_operand = expression.Substring(new_op_pos + 1)
            operator_ = expression.Substring(new_op_pos, 1)

            Select Case operator_
                Case "^"
                    Evaluate = Evaluate(left_operand) ^ Evaluate(right_operand)

                Case "*"
                    Evaluate = Evaluate(left_operand) * Evaluate(right_operand)

                Case "/"
                    Evaluate = Evaluate(left_operand) / Evaluate(right_operand)

                Case "\"
                    ' Integer division: "7\2" gives 3.
                    Evaluate = Evaluate(left_operand) \ Evaluate(right_operand)

                Case "%"
                    ' Mod keeps fractions on Doubles: "7.5%2" gives 1.5.
                    Evaluate = Evaluate(left_operand) Mod Evaluate(right_operand)

                Case "+"
                    Evaluate = Evaluate(left_operand) + Evaluate(right_operand)

                Case "-"
                    Evaluate = Evaluate(left_operand) - Evaluate(right_operand)
            End Select
            Exit Function
        End If

        ' There is no top-level + - * / \ % or ^ operator.
        ' See if the expression has enclosing parentheses.
        If expression.StartsWith("(") And expression.EndsWith("") Then
            ' Remove the parentheses and evaluate what's inside.
            Evaluate = Evaluate(expression.Substring(1, expr_len - 2))

        ElseIf expression.StartsWith("-") Then
            ' Unary minus.
            Evaluate = -Evaluate(expression.Substring(1))

        ElseIf expression.StartsWith("+") Then
            ' Unary plus.
            Evaluate = Evaluate(expression.Substring(1))

        Else
            ' "sqrt(16)" qualifies: paren_pos is 4, the name is "sqrt", the parameter is the 2
            ' characters from index 5, "16", giving 4.
            If expr_len > 5 And expression.EndsWith("") Then
                ' See if it looks like a function call.
                Dim paren_pos As Integer = expression.IndexOf("(")
                ' Requires a name before the first '('; an unlisted name falls through to
                ' Double.Parse and fails there.
                If paren_pos > 0 Then
                    ' Get the function name.
                    Dim func_name As String = expression.Substring(0, paren_pos)
                    ' Get the function parameter.
                    Dim param As String = expression.Substring(paren_pos + 1, expr_len - paren_pos - 2)
                    ' Look for a matching defined function name.
                    Select Case func_name.ToLower()
                        Case "sin"
                            Evaluate = Math.Sin(Evaluate(param))
                            Exit Function

                        Case "cos"
                            Evaluate = Math.Cos(Evaluate(param))
                            Exit Function

                        Case "tan"
                            Evaluate = Math.Tan(Evaluate(param))
                            Exit Function

                        Case "sqrt"
                            Evaluate = Math.Sqrt(Evaluate(param))
                            Exit Function

                        Case "fact"
                            Evaluate = Fact(Evaluate(param))
                            Exit Function
                    End Select
                End If

            End If

            ' This must be a simple value. Return the value.
            Try
                ' Double.Parse uses the current culture, so the accepted decimal separator depends
                ' on machine settings.
                Evaluate = Double.Parse(expression)
            Catch ex As Exception
                ' The message quotes the formula of this call, which in a recursive call is only
                ' the failing operand.
                Throw New FormatException("Cannot evaluate (" & formula & ")")
            End Try
        End If


    End Function

    ''' <summary>
    ''' Multiplies a, a-1, ... down to 2, so Fact(4) = 4*3*2 = 24; any value of 1 or less, including
    ''' 0 and negatives, returns 1.
    ''' </summary>
    Private Shared Function Fact(ByVal a As Double) As Double
        Dim intFact As Double

        ' CLng rounds, so a value like 2.5 changes and is rejected, while 3.0 passes.
        If CLng(a) <> a Then Throw New ArgumentException("Non-integer argument to fact function (" & Format(a) & ")")

        intFact = 1
        Do While a > 1
            intFact *= a
            a -= 1
        Loop

        Return intFact
    End Function

End Class
