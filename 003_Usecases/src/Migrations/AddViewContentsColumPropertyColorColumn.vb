' Adds a nullable Background text column, up to 4000 characters, to ViewContentsColumnProperties.
' Down drops it.
Imports System.Data.Entity.Migrations

Namespace Migrations
Public Partial Class AddViewContentsColumPropertyColorColumn
    Inherits DbMigration

    Public Overrides Sub Up()
        AddColumn("dbo.ViewContentsColumnProperties", "Background", Function(c) c.String(maxLength := 4000))
    End Sub

    Public Overrides Sub Down()
        DropColumn("dbo.ViewContentsColumnProperties", "Background")
    End Sub

End Class
End Namespace
