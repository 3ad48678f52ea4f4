Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  the window's messages, read from Lang.resx.
    '''</summary>
    Friend NotInheritable Class Lang

        Private Shared ReadOnly resourceMan As New Global.System.Resources.ResourceManager("Lang", GetType(Lang).Assembly)

        Private Sub New()
        End Sub

        Friend Shared ReadOnly Property Tips_Input_Port_Error() As String
            Get
                Return resourceMan.GetString("Tips_Input_Port_Error")
            End Get
        End Property

        Friend Shared ReadOnly Property Tips_Port_IsNot_Used() As String
            Get
                Return resourceMan.GetString("Tips_Port_IsNot_Used")
            End Get
        End Property

        Friend Shared ReadOnly Property Tips_Open_Folder_Error() As String
            Get
                Return resourceMan.GetString("Tips_Open_Folder_Error")
            End Get
        End Property
    End Class
End Namespace
