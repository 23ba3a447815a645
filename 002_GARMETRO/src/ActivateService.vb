' Reports and changes licence activation for one application name. Key state is read through
' Activator.GetActivatedKeys. Activation and deactivation instead run UnifaceActivatorConsole.exe
' from the application folder, and its exit code becomes the result. IsTrial is derived from
' EnableKeyCount, which is derived from ActivatedKeys, so each read of IsTrial queries the keys
' again. The name is set once in the constructor and cannot be changed from outside.
Imports UnifaceActivator
Imports UnifaceActivatorConsole.UnifaceActivatorConsole

Public Class ActivateService
    Public Sub New(ByVal applicationName As String)
        Me.ApplicationName = applicationName
    End Sub

    Private _ApplicationName As String

    Public Overloads Property ApplicationName As String
        Get
            Return _ApplicationName
        End Get
        Private Set(value As String)
            _ApplicationName = value
        End Set
    End Property

    Public ReadOnly Property ActivatedKeys As List(Of ActivatedKey)
        Get
            ' Not cached: each access calls Activator again, so EnableKeyCount and IsTrial always
            ' reflect the current key state.
            Return Activator.GetActivatedKeys(ApplicationName)
        End Get
    End Property

    Public ReadOnly Property EnableKeyCount As Integer
        Get
            Return ActivatedKeys.Where(Function(c) c.IsEnable).Count
        End Get
    End Property

    Public ReadOnly Property IsTrial As Boolean
        Get
            ' Trial means no key is enabled, including when the list holds only disabled keys.
            Return EnableKeyCount = 0
        End Get
    End Property

    Public Function Activate(ByVal productKey As String) As Activator.ActivateResult
        Return ExecuteActivator(ExecuteType.Activate, productKey)

    End Function

    Public Function DeActivate(ByVal productKey As String) As Activator.ActivateResult
        Return ExecuteActivator(ExecuteType.DeActivate, productKey)
    End Function


    Private Function ExecuteActivator(ByVal type As ExecuteType, ByVal productKey As String) As Activator.ActivateResult
        Try
            Using proc As New Process
                proc.StartInfo.FileName = IO.Path.Combine(My.Application.Info.DirectoryPath, "UnifaceActivatorConsole.exe")
                ' The key is wrapped in double quotes so it stays one argument, and any double
                ' quotes inside it are stripped first so they cannot end the quoted argument
                ' early.
                proc.StartInfo.Arguments = type & " " & ApplicationName & " " & """" & Replace(productKey, """", "") & """"
                proc.StartInfo.CreateNoWindow = True
                proc.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                proc.Start()
                ' Blocks the caller until the console tool exits; its exit code is returned as the
                ' ActivateResult.
                proc.WaitForExit()
                Return proc.ExitCode
            End Using
        Catch ex As Exception
            ' Any failure to start or run the tool, such as the executable being absent, becomes
            ' Failure rather than propagating.
            Return Activator.ActivateResult.Failure
        End Try

    End Function
End Class
