' Adds a non-nullable integer DisplayFormat column to Contents. Down removes it again.
Imports System.Data.Entity.Migrations

Namespace Migrations
Public Partial Class AddContentsDisplayFormat
    Inherits DbMigration

    Public Overrides Sub Up()
        AddColumn("dbo.Contents", "DisplayFormat", Function(c) c.Int(nullable:=False))
    End Sub

    Public Overrides Sub Down()
        DropColumn("dbo.Contents", "DisplayFormat")
    End Sub

End Class
End Namespace
