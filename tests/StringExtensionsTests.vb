Imports ShowPortUse.Lh.String

Public Class StringExtensionsTests

    <Fact>
    Public Sub EmptyInputIsRejectedBeforeItIsMeasured()
        Assert.Throws(Of ArgumentNullException)(Function() StringExtensions.PadRightWhileDouble("", 12, " "c))
    End Sub

End Class
