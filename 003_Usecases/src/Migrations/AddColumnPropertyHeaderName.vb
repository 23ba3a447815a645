' Adds a nullable HeaderName text column, up to 4000 characters, to ViewContentsColumnProperties.
' Down drops it.
Imports System.Data.Entity.Migrations

Namespace Migrations
Public Partial Class AddColumnPropertyHeaderName
    Inherits DbMigration

    Public Overrides Sub Up()
        AddColumn("dbo.ViewContentsColumnProperties", "HeaderName", Function(c) c.String(maxLength := 4000))
    End Sub

    Public Overrides Sub Down()
        DropColumn("dbo.ViewContentsColumnProperties", "HeaderName")
    End Sub

End Class
End Namespace
