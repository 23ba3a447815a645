' Builds the file-system paths the application uses, all under the user's roaming ApplicationData
' folder. Two base roots are joined with fixed subfolder and file names. The settings database,
' logging database, samples, trial and import getters create their containing folder each time
' they are read, so callers can write to the result right away. The base roots and the error log
' getter create nothing. Every property is worked out again on each access, so the timestamped
' trial and import paths change from one read to the next.
Imports System.IO

Public Class ApplicationPathService
    ''' <summary>
    ''' データベースへのパスを取得する
    ''' </summary>
    ''' <returns></returns>
    Public Shared ReadOnly Property GetApplicationDataPath As String
        Get
            ' Base root for most other paths; reading it only builds a string and creates no
            ' folder.
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Dorvinex", "GARMETRO")
        End Get
    End Property

    ''' <summary>
    ''' データベースへのパスを取得する
    ''' </summary>
    ''' <returns></returns>
    Public Shared ReadOnly Property GetDatabasePath As String
        Get
            ' FileInfo.Directory.Create builds every missing folder in the chain and does nothing
            ' if they already exist, so repeated reads are harmless.
            Dim filePath = New IO.FileInfo(Path.Combine(ApplicationPathService.GetApplicationDataPath, "Database", "Usecases.SettingContext.sdf"))
            filePath.Directory.Create()

            Return filePath.FullName
        End Get
    End Property

    ''' <summary>
    ''' サンプルファイルの保存場所
    ''' </summary>
    ''' <returns></returns>
    Public Shared ReadOnly Property GetSamplesPath As String
        Get
            Dim filePath = New IO.DirectoryInfo(Path.Combine(ApplicationPathService.GetApplicationDataPath, "Samples"))

            ' The Exists check skips the Create call when the Samples folder is already there; the
            ' full path is returned either way.
            If filePath.Exists = False Then
                filePath.Create()
            End If

            Return filePath.FullName
        End Get
    End Property

    ''' <summary>
    ''' IB-PUMPフォルダー
    ''' </summary>
    ''' <returns></returns>
    Public Shared ReadOnly Property GetIB_PUMPPath As String
        Get
            ' Second root, a sibling of the application root; only the logging database path is
            ' built from it.
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Dorvinex", "IB-PUMP")

        End Get
    End Property

    ''' <summary>
    ''' Loggingデータベースへのパスを取得する
    ''' </summary>
    ''' <returns></returns>
    Public Shared ReadOnly Property GetLoggingDatabasePath As String
        Get
            Dim filePath = New IO.FileInfo(Path.Combine(ApplicationPathService.GetIB_PUMPPath, "Database", "Usecases.LoggingContext.sdf"))
            filePath.Directory.Create()

            Return filePath.FullName
        End Get
    End Property

    ''' <summary>
    ''' エラーログへのパスを取得する
    ''' </summary>
    ''' <returns></returns>
    Public Shared ReadOnly Property GetErrorLogPath As String
        Get
            ' Unlike the database getters, this one does not create the folder that will hold the
            ' log file.
            Dim filePath = New IO.FileInfo(Path.Combine(ApplicationPathService.GetApplicationDataPath, "error.log"))
            Return filePath.FullName
        End Get
    End Property

    ''' <summary>
    ''' お試し期間中のリセット時に使用する退避先のフォルダー
    ''' </summary>
    ''' <returns></returns>
    Public Shared ReadOnly Property GetTrialRecreatePath As String
        Get
            ' Now.Ticks makes a new name on every read, so a caller must keep the returned value
            ' to find the same location again. Only the parent Trials folder is created; the
            ' ReCreate entry itself is not.
            Dim filePath = New IO.FileInfo(Path.Combine(ApplicationPathService.GetApplicationDataPath, "Trials", $"ReCreate{Now.Ticks.ToString}"))
            filePath.Directory.Create()

            Return filePath.FullName
        End Get
    End Property

    ''' <summary>
    ''' インポートファイルへのパスを取得する
    ''' </summary>
    ''' <returns></returns>
    Public Shared ReadOnly Property GetImportFilePath As String
        Get
            ' The "yyyyMMddHHmmss" stamp has one-second resolution, so two reads within the same
            ' second return the same temp file name. Only the Imports folder is created; the .sdf
            ' file is not.
            Dim filePath = New IO.FileInfo(Path.Combine(ApplicationPathService.GetApplicationDataPath, "Imports", $"temp_{Now.ToString("yyyyMMddHHmmss")}.sdf"))
            filePath.Directory.Create()
            Return filePath.FullName
        End Get
    End Property
End Class
