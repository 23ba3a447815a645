' Installs and controls a Windows service whose service name equals the given application name.
' Install registers GARMETRO-WEB.exe from the application folder with the framework's installutil,
' running elevated, and waits for the result. Start, stop and restart each launch an elevated
' PowerShell service cmdlet without waiting for it to finish. IsInstall, IsRunning and GetStatus
' query the service control manager afresh on each call. ShowServiceWindow opens the Services
' console for manual control.
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.ServiceProcess

Public Class WebInstallationService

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

    Public ReadOnly Property IsInstall As Boolean
        Get
            ' Matches by exact service name; no match means the service is not installed.
            If ServiceController.GetServices().Where(Function(c) c.ServiceName = ApplicationName).Count = 0 Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    Public ReadOnly Property IsRunning As Boolean
        Get
            ' Constructing the controller does not check that the service exists, but reading
            ' Status for a missing service throws, so IsInstall needs to be true first.
            Using sv As New ServiceController(ApplicationName)
                If sv.Status = ServiceControllerStatus.Running Then
                    Return True
                Else
                    Return False
                End If
            End Using

        End Get
    End Property

    Public Function Install() As InstallResult
        ' installutil is looked up in the running CLR's directory, so it matches the framework the
        ' application itself runs on.
        Dim framework = RuntimeEnvironment.GetRuntimeDirectory()
        Dim installutil = System.IO.Path.Combine(framework, "installutil.exe")
        If Not File.Exists(installutil) Then
            Return InstallResult.NotFoundInstaller
        End If

        Dim targetPath As String = IO.Path.Combine(My.Application.Info.DirectoryPath, "GARMETRO-WEB.exe")
        ' Quoted so that a folder path containing spaces stays a single argument.
        targetPath = """" & targetPath & """"
        Try
            Using proc As New Process
                proc.StartInfo.FileName = installutil
                proc.StartInfo.Arguments = targetPath
                proc.StartInfo.CreateNoWindow = True
                proc.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                ' RunAs requests elevation, which works because UseShellExecute defaults to true
                ' on .NET Framework; declining the prompt throws and ends in
                ' InstallResult.Exception.
                proc.StartInfo.Verb = "RunAs"
                proc.Start()
                proc.WaitForExit()
                ' installutil returns 0 on success; any other code is reported as Failure.
                If proc.ExitCode = 0 Then
                    Return InstallResult.Complete
                Else
                    Return InstallResult.Failure
                End If
            End Using
        Catch ex As Exception
            Return InstallResult.Exception

        End Try

    End Function

    Public Function GetStatus() As ServiceStatus
        Using sv As New ServiceController(ApplicationName)
            ' ServiceControllerStatus values 1 to 7 line up with the ServiceStatus members, so the
            ' direct conversion keeps the meaning.
            Return sv.Status
        End Using
    End Function

    Public Sub StartService()
        RunPowershellAsAdministrator("Start-Service " & QuotePowershellArgument(ApplicationName))
    End Sub

    Public Sub StopService()
        RunPowershellAsAdministrator("Stop-Service " & QuotePowershellArgument(ApplicationName))
    End Sub

    Public Sub RestartService()
        RunPowershellAsAdministrator("Restart-Service " & QuotePowershellArgument(ApplicationName))
    End Sub

    Private Shared Function QuotePowershellArgument(ByVal value As String) As String
        ' Wraps the value in single quotes and doubles any embedded single quote, which is
        ' PowerShell's literal-string escaping; for example O'Svc becomes 'O''Svc'.
        Return "'" & Replace(value, "'", "''") & "'"
    End Function

    Private Sub RunPowershellAsAdministrator(ByVal command As String)
        Try
            Using proc As New Process
                proc.StartInfo.FileName = "powershell"
                proc.StartInfo.Arguments = command
                proc.StartInfo.CreateNoWindow = True
                proc.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                proc.StartInfo.Verb = "RunAs"
                ' Does not wait for PowerShell to finish, so a status read right after this call
                ' may not yet show the change.
                proc.Start()
            End Using
        Catch ex As Win32Exception
            ''パスワード入力画面でキャンセルボタンを押されると例外が発生する.
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub ShowServiceWindow()
        Try
            Using proc As New Process
                proc.StartInfo.FileName = "mmc.exe"
                proc.StartInfo.Arguments = "services.msc"
                proc.Start()
            End Using
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Exception means installutil could not be started or run, for example when elevation was
    ''' cancelled.
    ''' </summary>
    Public Enum InstallResult
        Complete
        Failure
        NotFoundInstaller
        Exception
    End Enum

    ''' <summary>
    ''' Numbered to match System.ServiceProcess.ServiceControllerStatus so that GetStatus can
    ''' convert directly.
    ''' </summary>
    Public Enum ServiceStatus
        Stopped = 1
        StartPending = 2
        StopPending = 3
        Running = 4
        ContinuePending = 5
        PausePending = 6
        Paused = 7
    End Enum
End Class
