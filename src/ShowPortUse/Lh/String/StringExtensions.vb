Imports System.Text.RegularExpressions

Namespace ShowPortUse.Lh.String
Public NotInheritable Class StringExtensions

    Private Sub New()
    End Sub

#Region "Public methods"

    Public Shared Function PadLeftWhileDouble(input As String, length As Integer, Optional paddingChar As Char = " "c) As String
        Dim count = GetLengthWhileDouble(input)
        ' Target width is length plus the extra units GetLengthWhileDouble counts beyond Length.
        ' With Length 4, a counted length of 6 and length 10, this calls PadLeft(8) and adds four
        ' characters. The default pad character is a space.
        Return input.PadLeft(length - count + input.Length, paddingChar)
    End Function

    Public Shared Function PadRightWhileDouble(input As String, length As Integer, Optional paddingChar As Char = " "c) As String
        Dim count = GetLengthWhileDouble(input)
        Return input.PadRight(length - count + input.Length, paddingChar)
    End Function

    ''' <summary>
    ''' 在TextBox中字符串向左对齐，可兼容中文等两字节字符
    ''' </summary>
    ''' <param name="input">需要按左对齐的字符串</param>
    ''' <param name="SourceStringLength">字符串中最长的长度</param>
    ''' <param name="AppSpacelength">字符串之后增加多少个空格</param>
    ''' <returns>返回按左对齐后的字符串</returns>
    Public Shared Function WpfTextBoxStringPadLeft(input As String, SourceStringLength As Integer,
        AppSpacelength As Integer)
        Dim RealStringLength As Integer
        '如果字符串中有中文，则按中文的长度计算，1个中文等于两个ascii字符长度，这样按照ascii的排列显示就能完成中英文混排按左对齐排列
        Dim ResultString As String
        RealStringLength = GetLengthWhileDouble(input)
        ResultString = input
        If SourceStringLength > RealStringLength Then
            ' Each missing unit becomes one space. A SourceStringLength of 10 and a counted
            ' length of 7 append 3 spaces.
            ResultString = ResultString + Space(SourceStringLength - RealStringLength)
            '重新获取补加空格后的字符串长度
            RealStringLength = GetLengthWhileDouble(ResultString)
        End If
        ' The spaces go after the text, so the text itself stays left-aligned.
        ResultString = ResultString + Space(AppSpacelength)
        Return ResultString
    End Function

    ''' <summary>
    ''' 在TextBox中字符串向右对齐（其实是补加空格调整），可兼容中文等两字节字符
    ''' </summary>
    ''' <param name="input">需要按左对齐的字符串</param>
    ''' <param name="SourceStringLength">字符串中最长的长度（可兼容中文）</param>
    ''' <param name="AppSpacelength">字符串之后增加多少个空格，这数越大，就能越向后增加（和向左对齐不同）</param>
    ''' <returns>返回按左对齐后的字符串</returns>
    Public Shared Function WpfTextBoxStringPadRight(input As String, SourceStringLength As Integer, AppSpacelength As Integer)
        Dim RealStringLength As Integer
        '如果字符串中有中文，则按中文的长度计算，1个中文等于两个ascii字符长度，这样按照ascii的排列显示就能完成中英文混排按左对齐排列
        Dim ResultString As String
        RealStringLength = GetLengthWhileDouble(input)
        ResultString = input
        If SourceStringLength > RealStringLength Then
            ' Here the padding goes in front, which pushes the text to the right.
            ResultString = Space(SourceStringLength - RealStringLength) + ResultString
            '重新获取补加空格后的字符串长度
            RealStringLength = GetLengthWhileDouble(ResultString)
        End If
        ResultString = Space(AppSpacelength) + ResultString
        Return ResultString
    End Function

#End Region

    Private Shared Function GetLengthWhileDouble(input As String) As Integer
        If input Is Nothing Then
            ' Only null input throws; an empty string is measured like any other.
            Throw New ArgumentNullException()
        End If
        Return Regex.Replace(input, StringTables.MessageTable.YLjXtL44V3(0), StringTables.MessageTable.YLjXtL44V3(28)).Length
    End Function

End Class
End Namespace
