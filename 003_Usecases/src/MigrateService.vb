' Registers the custom migration initializer for SettingContext, then forces it on the shared
' context.
Imports System.Data.Entity

Public Class MigrateService

    Public Shared Sub SetInitializer()
        Database.SetInitializer(Of SettingContext)(New CustomMigrateDatabaseToLatestVersion)
        SettingContext.DbContext.Database.Initialize(True)
    End Sub

End Class
