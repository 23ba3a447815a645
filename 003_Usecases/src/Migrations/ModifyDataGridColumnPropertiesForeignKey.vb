' Swaps the DataGridColumnProperties-to-ColumnDefinitions foreign key for a cascading one, so
' deleting a ColumnDefinition also deletes the column properties that point to it. Down restores
' the key without cascade.
Imports System.Data.Entity.Migrations

Namespace Migrations
    Partial Public NotInheritable Class ModifyDataGridColumnPropertiesForeignKey
        Inherits DbMigration
    
        Public Overrides Sub Up()
            ' The key is found by its column and principal table rather than by constraint name,
            ' unlike the AutoOutputs and BindSettings changes.
            DropForeignKey("dbo.DataGridColumnProperties", "ColumnDefinition_ID", "dbo.ColumnDefinitions")
            AddForeignKey("dbo.DataGridColumnProperties", "ColumnDefinition_ID", "dbo.ColumnDefinitions", "ID", True)
        End Sub
        
        Public Overrides Sub Down()
            DropForeignKey("dbo.DataGridColumnProperties", "ColumnDefinition_ID", "dbo.ColumnDefinitions")
            AddForeignKey("dbo.DataGridColumnProperties", "ColumnDefinition_ID", "dbo.ColumnDefinitions", "ID")
        End Sub
    End Class
End Namespace
