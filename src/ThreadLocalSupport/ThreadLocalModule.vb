Namespace ThreadLocalSupport
Friend Module ThreadLocalModule

    ''' <summary>
    ''' Holds one T for each thread, made on that thread's first GetInstance.
    ''' </summary>
    Friend NotInheritable Class ThreadStaticBox(Of T As New)
        Private ReadOnly _instance As New System.Threading.ThreadLocal(Of T)(Function() New T())

        Friend Function GetInstance() As T
            Return _instance.Value
        End Function
    End Class

End Module
End Namespace
