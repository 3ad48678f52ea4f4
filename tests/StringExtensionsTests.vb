Imports ShowPortUse.Lh.String

Public Class StringExtensionsTests

    <Fact>
    Public Sub NullInputIsRejectedBeforeItIsMeasured()
        ' Nothing must raise ArgumentNullException rather than fail later when its length is read.
        Assert.Throws(Of ArgumentNullException)(Function() StringExtensions.PadRightWhileDouble(Nothing, 12, " "c))
    End Sub

End Class
