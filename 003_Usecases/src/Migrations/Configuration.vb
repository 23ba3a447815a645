' Migration settings for SettingContext: only explicit migrations run, and
' SQLiteMigrationSqlGenerator writes their SQL for the System.Data.SQLite provider.
Imports System.Data.Entity.Migrations

Namespace Migrations
    Public NotInheritable Class Configuration
        Inherits DbMigrationsConfiguration(Of SettingContext)

        Public Sub New()
            AutomaticMigrationsEnabled = False
            SetSqlGenerator("System.Data.SQLite", New SQLiteMigrationSqlGenerator)
        End Sub
    End Class
End Namespace
