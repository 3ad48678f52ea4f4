' Stand-in for the program's table of hidden strings. The real table is not part of this
' project; every look-up fails, and no string is decoded.
Namespace StringTables
Friend NotInheritable Class MessageTable

    Private Sub New()
    End Sub

    Friend Shared Function GetString(index As Integer) As String
        Throw New NotSupportedException(String.Format("String {0} of the message table is hidden.", index))
    End Function

    Friend Shared Function YLjXtL44V3(index As Integer) As String
        Return GetString(index)
    End Function

End Class
End Namespace
