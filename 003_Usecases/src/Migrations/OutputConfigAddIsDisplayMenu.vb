' Adds a non-nullable IsDisplayMenu flag to AutoOutputs, defaulting to true for existing rows.
' Down drops it.
Imports System.Data.Entity.Migrations

Namespace Migrations
Public Partial Class OutputConfigAddIsDisplayMenu
    Inherits DbMigration

    Public Overrides Sub Up()
        AddColumn("dbo.AutoOutputs", "IsDisplayMenu", Function(c) c.Boolean(nullable := False, defaultValue := True))
    End Sub

    Public Overrides Sub Down()
        DropColumn("dbo.AutoOutputs", "IsDisplayMenu")
    End Sub
End Class
End Namespace
