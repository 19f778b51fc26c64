Public Module Validate

    ''' <summary>
    ''' 数字判断
    ''' </summary>
    ''' <param name="str">str:対象データ</param>
    ''' <returns>True=正常 False=異常</returns>
    ''' <remarks></remarks>
    Public Function IsNumber(ByVal str As String) As Boolean
        ' Accepts an optional minus sign and no leading zeros, with "0" on its own, so "-0", "+5",
        ' "007" and "" are rejected. Regex.IsMatch throws on Nothing.
        If System.Text.RegularExpressions.Regex.IsMatch(str, "^[-]?[1-9][0-9]*$|^0$") Then
            '数字の場合
            Return True '戻り値にTrueを返す
        Else
            '数字でない場合
            Return False '戻り値にFalseを返す
        End If
    End Function

    ''' <summary>
    ''' 範囲判断
    ''' </summary>
    ''' <param name="str">判断値 </param>
    ''' <param name="min">最小値 </param>
    ''' <param name="max">最大値 </param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CheckRange(ByVal str As String, ByVal min As Integer, ByVal max As Integer) As Boolean
        Dim nValue As Integer
        If IsNumber(str) = False Then
            Return False
        End If

        ' Text can pass IsNumber and still be too large for Int32, such as "99999999999". TryParse
        ' then fails and the result is False.
        If Int32.TryParse(str, nValue) = False Then
            Return False
        Else
            ' Both bounds are inclusive.
            If nValue < min Or nValue > max Then
                Return False
            Else
                Return True
            End If
        End If
    End Function


End Module
