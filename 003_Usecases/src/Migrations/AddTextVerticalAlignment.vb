' Adds a non-nullable integer VerticalAlignment column to the Contents table. Down drops that
' column.
Imports System.Data.Entity.Migrations

Namespace Migrations
Public Partial Class AddTextVerticalAlignment
    Inherits DbMigration

    Public Overrides Sub Up()
        AddColumn("dbo.Contents", "VerticalAlignment", Function(c) c.Int(nullable:=False))
    End Sub

    Public Overrides Sub Down()
        DropColumn("dbo.Contents", "VerticalAlignment")
    End Sub

End Class
End Namespace
