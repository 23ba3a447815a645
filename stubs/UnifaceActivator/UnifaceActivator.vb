' Stand-in for the licence library and its console tool (no registry serves them, and their licence
' server cannot be had): it always refuses. No key is ever activated, so the program stays in trial;
' the console tool is not shipped, so Activate and DeActivate end in Failure.
Namespace UnifaceActivator
    Public Class ActivatedKey
        Public Property Key As String
        Public Property IsEnable As Boolean
    End Class

    Public Class Activator
        Public Enum ActivateResult
            Success
            Failure
            NotFoundKey
            ActivatedKey
            DuplicateKey
            FailConnectServer
            NotConnectedServer
            Exception
        End Enum

        Public Shared Function GetActivatedKeys(applicationName As String) As List(Of ActivatedKey)
            Return New List(Of ActivatedKey)()
        End Function
    End Class
End Namespace

Namespace UnifaceActivatorConsole
    Public Class UnifaceActivatorConsole
        Public Enum ExecuteType
            Activate
            DeActivate
        End Enum
    End Class
End Namespace
