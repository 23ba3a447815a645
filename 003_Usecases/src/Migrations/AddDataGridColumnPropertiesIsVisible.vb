' Adds a required IsVisible flag to DataGridColumnProperties and drops it on downgrade.
Imports System.Data.Entity.Migrations

Namespace Migrations
    Partial Public NotInheritable Class AddDataGridColumnPropertiesIsVisible
        Inherits DbMigration
    
        Public Overrides Sub Up()
            AddColumn("dbo.DataGridColumnProperties", "IsVisible", Function(c) c.Boolean(nullable := False, defaultValue := True))
            ' Sets every existing row to visible, which matches the column's default of true.
            Sql("UPDATE DataGridColumnProperties SET IsVisible = 1 ")
        End Sub
        
        Public Overrides Sub Down()
            DropColumn("dbo.DataGridColumnProperties", "IsVisible")
        End Sub
    End Class
End Namespace
