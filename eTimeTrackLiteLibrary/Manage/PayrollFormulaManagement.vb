#Region " Imports "

Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Data.Common
Imports System.Data.OleDb

#End Region


Namespace Manage

    ''' <summary>
    ''' It is Business Class which has all supported functionallity for
    ''' Managnig PayrollFormulas. It has support for adding new PayrollFormulas
    ''' ,updating existing PayrollFormulas, retriving PayrollFormulass list,
    ''' Database related errors are retuened in message property of objError object
    ''' </summary>
    Public Class PayrollFormulaManagement
        Inherits DatabaseConnection

        ''' <summary>
        ''' Lower values bind more loosely. The scanner keeps the loosest operator found outside all
        ''' brackets, splits the formula there and evaluates each side recursively. "*" and "/" both
        ''' use Times, so they rank equally.
        ''' </summary>
        Private Enum Precedence
            None = 11
            Unary = 10
            Power = 9
            Times = 8
            Div = 7
            IntDiv = 6
            Modulus = 5
            Plus = 4
        End Enum

        ''' <summary>
        ''' This function inserts PayrollFormula into database
        ''' </summary>
        ''' <param name="objPayrollFormula">PayrollFormula object which has 
        ''' PayrollFormula to be inserted</param>
        ''' <param name="objError">Error object  </param>
        Public Shared Sub AddPayrollFormula(ByRef objPayrollFormula As PayrollFormula, ByRef objError As ErrorObj)
            ' Add does nothing when objError already carries a message. Update, Delete and the
            ' list call run regardless.
            If objError.Message <> "" Then Exit Sub
            Try

                setupDB()

                ' OleDb binds "?" markers by position, not by parameter name, so the order of the
                ' AddWithValue calls must match the order of the markers.
                Dim m_Command As New OleDbCommand("Insert into PayrollFormulas" & _
                            "(FormulaName,FormulaValue) values(?,?)")
                m_Command.Parameters.AddWithValue("@FormulaName", Trim(objPayrollFormula.FormulaName))
                m_Command.Parameters.AddWithValue("@FormulaValue", Trim(objPayrollFormula.FormulaValue))

                MyExecuteNonQuery(m_Command)

            Catch Ex As Exception
                ' The database methods overwrite objError.Message, while EvaluateExpression
                ' appends to it.
                objError.Message = Ex.Message
            Finally

                ' Runs whether or not the command failed.
                UnloadDB(False)

            End Try
        End Sub

        ''' <summary>
        ''' This Function Modifies PayrollFormula details in the database
        ''' </summary>
        ''' <param name="objPayrollFormula">PayrollFormula object which has
        ''' PayrollFormula details to be updated
        ''' </param>
        ''' <param name="objError">Error object
        ''' </param>
        Public Shared Sub UpdatePayrollFormula(ByRef objPayrollFormula As PayrollFormula, ByRef objError As ErrorObj)
            Try

                setupDB()

                Dim m_Command As New OleDbCommand("Update PayrollFormulas set " & _
                            "FormulaName=?," & _
                            "FormulaValue=? where " & _
                            "FormulaName=?")
                m_Command.Parameters.AddWithValue("@FormulaName", Trim(objPayrollFormula.FormulaName))
                m_Command.Parameters.AddWithValue("@FormulaValue", Trim(objPayrollFormula.FormulaValue))
                m_Command.Parameters.AddWithValue("@OldFormulaName", If(objPayrollFormula.FormulaName, ""))

                MyExecuteNonQuery(m_Command)

            Catch Ex As Exception
                objError.Message = Ex.Message
            Finally

                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' This Function Deletes a PayrollFormula From the database
        ''' </summary>
        ''' <param name="FormulaName">
        ''' PayrollFormula to be deleted from the database
        ''' </param>
        ''' <param name="objError">
        ''' Error object
        ''' </param>
        Public Shared Sub DeletePayrollFormula(ByRef FormulaName As String, ByRef objError As ErrorObj)

            Try

                setupDB()

                Dim m_Command As New OleDbCommand("Delete From PayrollFormulas " & _
                " where FormulaName= ?")
                m_Command.Parameters.AddWithValue("@FormulaName", Trim(FormulaName))

                MyExecuteNonQuery(m_Command)

            Catch Ex As Exception
                objError.Message = Ex.Message
            Finally

                UnloadDB(False)

            End Try
        End Sub

        ''' <summary>
        ''' This Function Retrives PayrollFormula from database 
        ''' </summary>
        ''' <param name="ObjDataview">
        ''' [out] It is set of PayrollFormulas object
        ''' </param>
        ''' <param name="objError">The error object</param>
        ''' <remarks>
        ''' Whenever called it creates new DataView object 
        ''' and tries to get all PayrollFormulas detail. The detail will be 
        ''' populated in the Data Set if returns the creates Data
        ''' View object else return nothing.
        ''' </remarks>
        Public Shared Sub GetPayrollFormulaList(ByRef ObjDataview As DataView, ByRef objError As ErrorObj)
            Dim m_DataSet As DataSet
            Try

                setupDB()

                Dim m_Command As New OleDbCommand
                m_Command.CommandText = "select * from PayrollFormulas "
                m_DataSet = New DataSet
                MyFill(m_Command, m_DataSet)
                ' If setup or the fill throws, ObjDataview keeps whatever the caller passed in,
                ' and only objError reports the failure.
                ObjDataview = m_DataSet.Tables(0).DefaultView

            Catch Ex As Exception
                objError.Message = Ex.Message
            Finally

                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' This is an exciting little function I wrote to allow me to pass a string formula to a function and return a Double value for that formula.
        ''' The formula may contain any of the normal 
        ''' binary operators +, Minus, *, /, ^ (power), and \ (integer div).  Also included 
        ''' are a few functions I figured might be useful later, like Sqrt, Sin, 
        ''' Cos, Tan.  Standard operator precedence is used, with ()'s used to 
        ''' group.
        ''' EvaluateExpression takes a String and returns a Double.  
        ''' </summary>
        ''' <param name="expression">The string expression that is to be evaluated.</param>
        ''' <param name="m_Primatives">This function also allows you to pass in a Hashtable of primatives (named constants, like
        ''' "PI" or "Diameter").  The function will then substitude the values that you pass in as primatives before evaluating the expression.</param>
        ''' <param name="objError">Error object that collects the error messages.</param>
        ''' <returns>A Double that results from evaluating the string expression.</returns>
        ''' <remarks>You may also pass in a hashtable of primatives in the second parameter.  When passing in primative 
        ''' values, you may use any valid Double value, including variables, Length. For example, to create a 
        ''' primative in C# called "PI", with value 3.14, use this syntax:
        ''' hashtable.Add("PI", 3.14);
        ''' Then you can pass the hashtable into EvaluateExpression, along with a formula, using this syntax:
        ''' EvaluateExpression(formula, hashtable);
        ''' If the primative is not in the hashtable
        ''' when passed into EvaluateExpression, but is in the expression, the function will return 0.0. 
        ''' If there is an error parsing the primative into a Double, the function will also
        ''' return 0.0, but will provide an error message in objError. </remarks>
        Public Shared Function EvaluateExpression(ByVal expression As String, ByVal m_Primatives As Hashtable, ByRef objError As ErrorObj) As Double
            Dim dblReturn As Double
            Dim expr As String = expression.Replace(" ", "")

            Dim length As Integer = Len(expr)
            ' Empty text counts as 0, and this includes an empty operand: "5*" gives 5*0 = 0.
            If length = 0 Then
                dblReturn = 0
                Return dblReturn
            End If
            Dim curChar As String
            Dim curPrec As Precedence
            Dim curPrecPos As Integer
            Dim allowAnyOp As Boolean = True
            Dim unary As Boolean
            Dim lcount As Integer
            Dim bracescount As Integer
            Dim sqrbracescount As Integer

            curPrec = Precedence.None
            Dim i As Integer
            For i = 0 To length - 1
                curChar = expr.Substring(i, 1)
                unary = False
                Select Case curChar
                    Case " "
                    Case "("
                        lcount += 1
                        unary = True
                    Case ")"
                        lcount -= 1
                        unary = False
                    Case "{"
                        bracescount += 1
                        unary = True
                    Case "}"
                        bracescount -= 1
                        unary = False
                    Case "["
                        sqrbracescount += 1
                        unary = True
                    Case "]"
                        sqrbracescount -= 1
                        unary = False
                    Case Else
                        ' Operators inside any bracket pair are skipped here. The three bracket
                        ' kinds are counted separately.
                        If (lcount = 0 And bracescount = 0 And sqrbracescount = 0) Then

                            If curChar = "^" Or curChar = "*" Or curChar = "/" Or curChar = "\" Or curChar = "%" Or curChar = "+" Or curChar = "-" Then
                                unary = True
                                Select Case curChar
                                    Case "^"
                                        ' ">=" lets a later operator of equal rank replace an
                                        ' earlier one, so the split falls on the rightmost one.
                                        ' "8-3-2" splits as (8-3)-2 = 3, and "2^3^2" as (2^3)^2 =
                                        ' 64.
                                        If curPrec >= Precedence.Power Then
                                            curPrec = Precedence.Power
                                            curPrecPos = i
                                        End If
                                    Case "*", "/"
                                        If curPrec >= Precedence.Times Then
                                            curPrec = Precedence.Times
                                            curPrecPos = i
                                        End If
                                    Case "\"
                                        If curPrec >= Precedence.IntDiv Then
                                            curPrec = Precedence.IntDiv
                                            curPrecPos = i
                                        End If
                                    Case "%"
                                        If curPrec >= Precedence.Modulus Then
                                            curPrec = Precedence.Modulus
                                            curPrecPos = i
                                        End If
                                    Case "+", "-"
                                        ' A "+" or "-" at the start, or right after an operator or
                                        ' opening bracket, is a sign and not a split point. "2*-3"
                                        ' splits at "*", and the right side "-3" goes through the
                                        ' leading-sign branch.
                                        If (Not allowAnyOp) And curPrec >= Precedence.Plus Then
                                            curPrec = Precedence.Plus
                                            curPrecPos = i
                                        End If
                                End Select
                            End If
                        End If
                End Select
                If lcount < 0 Then
                    ' Error texts expand every capital B, H, D and C to Basic, HRA, DA and
                    ' Conveyance, so the shown formula can differ from the input. Each
                    ' message is appended after a new line, so one evaluation can collect
                    ' several.
                    objError.Message = objError.Message & System.Environment.NewLine & "Too many close parentheses ) in '" & expression.Replace("B", "Basic").Replace("H", "HRA").Replace("D", "DA").Replace("C", "Conveyance") & "'"

                    GoTo EARLYOUT
                End If
                If bracescount < 0 Then
                    objError.Message = objError.Message & System.Environment.NewLine & "Too many close parentheses } in '" & expression.Replace("B", "Basic").Replace("H", "HRA").Replace("D", "DA").Replace("C", "Conveyance") & "'"

                    GoTo EARLYOUT

                End If
                If sqrbracescount < 0 Then
                    objError.Message = objError.Message & System.Environment.NewLine & "Too many close parentheses ] in '" & expression.Replace("B", "Basic").Replace("H", "HRA").Replace("D", "DA").Replace("C", "Conveyance") & "'"

                    GoTo EARLYOUT

                End If
                ' Records whether the character just read leaves the next "+" or "-" as a sign.
                ' Operands and closing brackets clear it.
                allowAnyOp = unary
            Next i
            If lcount <> 0 Then
                objError.Message = objError.Message & System.Environment.NewLine & "Missing close parenthesis "")""in '" & expression.Replace("B", "Basic").Replace("H", "HRA").Replace("D", "DA").Replace("C", "Conveyance") & "'"
                GoTo EARLYOUT
            ElseIf bracescount <> 0 Then
                objError.Message = objError.Message & System.Environment.NewLine & "Missing close parenthesis in ""}""'" & expression.Replace("B", "Basic").Replace("H", "HRA").Replace("D", "DA").Replace("C", "Conveyance") & "'"
                GoTo EARLYOUT
            ElseIf sqrbracescount <> 0 Then
                objError.Message = objError.Message & System.Environment.NewLine & "Missing close parenthesis in ""]""'" & expression.Replace("B", "Basic").Replace("H", "HRA").Replace("D", "DA").Replace("C", "Conveyance") & "'"
                GoTo EARLYOUT
            End If
            ' A top-level operator was found. Splitting is tried before bracket stripping, so
            ' "(1)+(2)" splits at "+". In "-2^2" the leading "-" is a sign, so the split at "^"
            ' gives (-2)^2 = 4.
            If curPrec < Precedence.None Then
                Dim leftstr As String = expr.Substring(0, curPrecPos)
                Dim rightstr As String = expr.Substring(curPrecPos + 1)
                Dim ch As String = expr.Substring(curPrecPos, 1)
                Select Case ch
                    Case "^"
                        ' Every step is rounded to two decimals with Math.Round's default to-even
                        ' rule, so rounding compounds. "10/3*3" gives 3.33*3 = 9.99, and 0.125
                        ' rounds to 0.12.
                        dblReturn = System.Math.Round(System.Math.Pow(EvaluateExpression(leftstr, m_Primatives, objError), EvaluateExpression(rightstr, m_Primatives, objError)), 2)
                        GoTo EARLYOUT

                    Case "*"
                        dblReturn = System.Math.Round(EvaluateExpression(leftstr, m_Primatives, objError) * EvaluateExpression(rightstr, m_Primatives, objError), 2)
                        GoTo EARLYOUT

                    Case "/"
                        dblReturn = System.Math.Round(EvaluateExpression(leftstr, m_Primatives, objError) / EvaluateExpression(rightstr, m_Primatives, objError), 2)
                        GoTo EARLYOUT

                    Case "\"

                        ' VB's "\" converts both Double operands to Long with to-even rounding
                        ' before dividing, so 7.5\2 is 8\2 = 4. A zero divisor throws here instead
                        ' of giving Infinity as "/" does.
                        dblReturn = (System.Math.Round(EvaluateExpression(leftstr, m_Primatives, objError) \ EvaluateExpression(rightstr, m_Primatives, objError), 2))
                        GoTo EARLYOUT

                    Case "%"
                        ' Mod on Doubles keeps the fraction and the sign of the dividend: 7.5%2 =
                        ' 1.5 and -7%3 = -1.
                        dblReturn = System.Math.Round(EvaluateExpression(leftstr, m_Primatives, objError) Mod EvaluateExpression(rightstr, m_Primatives, objError), 2)
                        GoTo EARLYOUT

                    Case "+"
                        dblReturn = System.Math.Round(EvaluateExpression(leftstr, m_Primatives, objError) + EvaluateExpression(rightstr, m_Primatives, objError), 2)
                        GoTo EARLYOUT

                    Case "-"
                        dblReturn = System.Math.Round(EvaluateExpression(leftstr, m_Primatives, objError) - EvaluateExpression(rightstr, m_Primatives, objError), 2)
                        GoTo EARLYOUT
                End Select
            End If
            ' Reached only when there is no top-level operator, so the outer pair encloses the
            ' whole text and is dropped.
            If expr.StartsWith("(") And expr.EndsWith(")") Then
                dblReturn = System.Math.Round(EvaluateExpression(expr.Substring(1, length - 2), m_Primatives, objError), 2)
                GoTo EARLYOUT
            ElseIf expr.StartsWith("{") And expr.EndsWith("}") Then
                dblReturn = System.Math.Round(EvaluateExpression(expr.Substring(1, length - 2), m_Primatives, objError), 2)
                GoTo EARLYOUT
            ElseIf expr.StartsWith("[") And expr.EndsWith("]") Then
                dblReturn = System.Math.Round(EvaluateExpression(expr.Substring(1, length - 2), m_Primatives, objError), 2)
                GoTo EARLYOUT
            ElseIf expr.StartsWith("-") Then
                dblReturn = -System.Math.Round(EvaluateExpression(expr.Substring(1), m_Primatives, objError), 2)
                GoTo EARLYOUT
            ElseIf expr.StartsWith("+") Then
                dblReturn = System.Math.Round(EvaluateExpression(expr.Substring(1), m_Primatives, objError), 2)
                GoTo EARLYOUT
            ElseIf length > 3 And expr.EndsWith(")") Then 'make sure there's a func name and arg
                Dim index As Integer = expr.IndexOf("(")
                If index > 0 Then
                    Dim leftstr As String = expr.Substring(0, index)
                    Dim rightstr As String = expr.Substring(index + 1, length - index - 2)
                    Dim word As String = leftstr.ToLower()
                    Select Case word
                        Case "sin"
                            dblReturn = System.Math.Round(System.Math.Sin(EvaluateExpression(rightstr, m_Primatives, objError)), 2)
                            GoTo EARLYOUT
                        Case "cos"
                            dblReturn = System.Math.Round(System.Math.Cos(EvaluateExpression(rightstr, m_Primatives, objError)), 2)
                            GoTo EARLYOUT
                        Case "tan"
                            dblReturn = System.Math.Round(System.Math.Tan(EvaluateExpression(rightstr, m_Primatives, objError)), 2)
                            GoTo EARLYOUT
                        Case "sqrt"
                            dblReturn = System.Math.Round(System.Math.Sqrt(EvaluateExpression(rightstr, m_Primatives, objError)), 2)
                            GoTo EARLYOUT
                        Case "!"
                            dblReturn = System.Math.Round(Factorial(EvaluateExpression(rightstr, m_Primatives, objError)), 2)
                            GoTo EARLYOUT
                    End Select
                End If
            End If
            ' The whole remaining text must match a key under the Hashtable's comparer. The value
            ' is parsed with the current culture. An unknown name or an unparsable value appends a
            ' message and leaves the result at 0.
            If m_Primatives.Contains(expr) Then
                Try
                    Dim dblValue As Double = Double.Parse(m_Primatives(expr).ToString())
                    dblReturn = System.Math.Round(dblValue, 2)
                Catch e As Exception
                    objError.Message &= System.Environment.NewLine & "Primative '" & expr.Replace("B", "Basic").Replace("H", "HRA").Replace("D", "DA").Replace("C", "Conveyance") & "' has value '" & m_Primatives(expr).ToString() & "' which is not a Double."
                End Try
            Else
                Try
                    Dim dblValue As Double = Double.Parse(expr)
                    dblReturn = System.Math.Round(dblValue, 2)
                Catch e As Exception
                    objError.Message &= System.Environment.NewLine & "Error evaluating '" & expression.Replace("B", "Basic").Replace("H", "HRA").Replace("D", "DA").Replace("C", "Conveyance") & "' as a constant."
                End Try
            End If
' Every handled path ends here. Exceptions from "\" or Factorial are not caught in this function
' and reach the caller.
EARLYOUT:
            Return dblReturn
        End Function

        ''' <summary>
        ''' Accepts only whole numbers. 5 gives 120, and any value of 1 or less gives 1. A
        ''' non-integer such as 2.5 throws ArgumentException.
        ''' </summary>
        Public Shared Function Factorial(ByVal value As Double) As Double
            If (CLng(value) <> value) Then
                Throw New System.ArgumentException("Parameter to Factorial function must be an integer in Factorial(" & Format(value) & ")")
            End If
            Dim dblReturn As Double = 1
            While (value > 1)
                dblReturn *= value
                value -= 1
            End While
            Return dblReturn
        End Function

    End Class
End Namespace
