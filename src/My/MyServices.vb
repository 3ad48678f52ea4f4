Option Strict Off
Option Explicit On


Namespace My
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Friend Module MyServices

        ''' <summary>
        ''' Each provider lazily creates its object on the first GetInstance call, one per thread,
        ''' so the properties below keep no instances of their own.
        ''' </summary>
        Private _computer As New Global.My.MyProject.ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Devices.Computer)
        Private _user As New Global.My.MyProject.ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.ApplicationServices.User)
        Private _windows As New Global.My.MyProject.ThreadSafeObjectProvider(Of WindowsContainer)
        Private _log As New Global.My.MyProject.ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Logging.Log)

        Friend ReadOnly Property Application() As Global.ShowPortUse.Application
            Get
                ' CType yields Nothing when there is no current application and throws
                ' InvalidCastException when it is of another type.
                Return CType(Global.System.Windows.Application.Current, Global.ShowPortUse.Application)
            End Get
        End Property

        Friend ReadOnly Property Computer() As Global.Microsoft.VisualBasic.Devices.Computer
            Get
                Return _computer.GetInstance()
            End Get
        End Property

        Friend ReadOnly Property User() As Global.Microsoft.VisualBasic.ApplicationServices.User
            Get
                Return _user.GetInstance()
            End Get
        End Property

        Friend ReadOnly Property Log() As Global.Microsoft.VisualBasic.Logging.Log
            Get
                Return _log.GetInstance()
            End Get
        End Property

        ''' <summary>
        ''' Each call to GetInstance returns the container for the calling thread, so window default
        ''' instances reached through it are also per thread.
        ''' </summary>
        Friend ReadOnly Property Windows() As WindowsContainer
            <Global.System.Diagnostics.DebuggerHidden()> _
            Get
                Return _windows.GetInstance()
            End Get
        End Property


        ''' <summary>
        ''' The attribute makes Visual Basic add to this class one property per class in the project
        ''' derived from System.Windows.Window; that property's getter passes its backing field to
        ''' Create__Instance__, and its setter, given Nothing, passes the field to
        ''' Dispose__Instance__.
        ''' </summary>
        <Global.Microsoft.VisualBasic.MyGroupCollection("System.Windows.Window", "Create__Instance__", "Dispose__Instance__", "My.MyWpfExtenstionModule.Windows")> _
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
        Friend NotInheritable Class WindowsContainer

            ''' <summary>
            ''' ThreadStatic gives each thread its own table, starting as Nothing, so windows being
            ''' built on other threads are never seen here.
            ''' </summary>
            <Global.System.ThreadStatic()> Private Shared _windowBeingCreated As Global.System.Collections.Hashtable

            ''' <summary>
            ''' Example: if WindowA's constructor reads WindowB's default instance, the table holds
            ''' both types and succeeds. If WindowA's constructor reads WindowA's default instance,
            ''' the type is already present and the call throws.
            ''' </summary>
            <Global.System.Diagnostics.DebuggerHiddenAttribute()> _
            Private Shared Function Create__Instance__(Of TWindow As {New, Global.System.Windows.Window})(ByVal instance As TWindow) As TWindow
                ' Passing an existing window returns it unchanged; only Nothing triggers
                ' construction.
                If instance Is Nothing Then
                    ' A type already in the table means its constructor is asking for its own
                    ' default instance again, so this throws instead of recursing without end.
                    If _windowBeingCreated IsNot Nothing Then
                        If _windowBeingCreated.ContainsKey(GetType(TWindow)) = True Then
                            Throw New Global.System.InvalidOperationException(Global.StringTables.MessageTable.GetString(882))
                        End If
                    Else
                        ' The table is created on first use because a ThreadStatic initializer
                        ' would run on only one thread.
                        _windowBeingCreated = New Global.System.Collections.Hashtable
                    End If
                    ' Add would throw on a duplicate key, but the check above has already ruled
                    ' that out.
                    _windowBeingCreated.Add(GetType(TWindow), Nothing)
                    Try
                        Return New TWindow()
                    Finally
                        ' Removal sits in Finally so that a constructor that throws does not leave
                        ' its type marked; otherwise every later request for that window on this
                        ' thread would throw.
                        _windowBeingCreated.Remove(GetType(TWindow))
                    End Try
                Else
                    Return instance
                End If
            End Function

            ''' <summary>
            ''' Clears only the caller's reference, normally the backing field, without closing the
            ''' window; the next read of that property then builds a new one.
            ''' </summary>
            <Global.System.Diagnostics.DebuggerHiddenAttribute()> _
            Private Sub Dispose__Instance__(Of TWindow As Global.System.Windows.Window)(ByRef o As TWindow)
                o = Nothing
            End Sub

            <Global.System.Diagnostics.DebuggerHiddenAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Sub New()

                MyBase.New()
            End Sub


            ''' <summary>
            ''' Equals, GetHashCode and ToString only defer to Object and are hidden from
            ''' IntelliSense, which keeps the per-window properties at the top of member lists.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function Equals(ByVal o As Object) As Boolean

                Return MyBase.Equals(o)
            End Function

            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function GetHashCode() As Integer

                Return MyBase.GetHashCode
            End Function

            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Friend Function GetWindowType() As Global.System.Type

                Return GetType(WindowsContainer)
            End Function


            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function ToString() As String

                Return MyBase.ToString
            End Function

        End Class

    End Module
End Namespace
