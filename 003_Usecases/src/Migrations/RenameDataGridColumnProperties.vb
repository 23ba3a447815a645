' Renames the DataGridColumnProperties table to ViewContentsColumnProperties. Down renames it back
' to the old name.
Imports System.Data.Entity.Migrations

Namespace Migrations
Public Partial Class RenameDataGridColumnProperties
    Inherits DbMigration

    Public Overrides Sub Up()
        RenameTable("dbo.DataGridColumnProperties", "ViewContentsColumnProperties")
    End Sub

    Public Overrides Sub Down()
        RenameTable("dbo.ViewContentsColumnProperties", "DataGridColumnProperties")
    End Sub

End Class
End Namespace
