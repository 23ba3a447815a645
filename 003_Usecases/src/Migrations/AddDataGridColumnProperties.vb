' Creates the DataGridColumnProperties table, which stores a horizontal alignment per column and
' links each row to a ViewContents and, optionally, to a ColumnDefinition. Up builds the table,
' its keys and its indexes, and Down takes them apart in reverse order.
Imports System
Imports System.Data.Entity.Migrations

Namespace Migrations
    Partial Public NotInheritable Class AddDataGridColumnProperties
        Inherits DbMigration
    
        Public Overrides Sub Up()
            ' ColumnDefinition_ID is nullable and has no cascade. ViewContents_ID is required and
            ' cascades, so deleting a ViewContents row also deletes its column properties.
            CreateTable(
                "dbo.DataGridColumnProperties",
                Function(c) New With
                    {
                        .ID = c.Int(nullable := False, identity := True),
                        .HorizontalAlignment = c.Int(nullable := False),
                        .ColumnDefinition_ID = c.Int(),
                        .ViewContents_ID = c.Int(nullable := False)
                    }) _
                .PrimaryKey(Function(t) t.ID) _
                .ForeignKey("dbo.ColumnDefinitions", Function(t) t.ColumnDefinition_ID) _
                .ForeignKey("dbo.ViewContents", Function(t) t.ViewContents_ID, cascadeDelete := True) _
                .Index(Function(t) t.ColumnDefinition_ID) _
                .Index(Function(t) t.ViewContents_ID)
            
        End Sub
        
        ''' <summary>
        ''' The foreign keys are dropped first, then the indexes on the same columns, and the table
        ''' last.
        ''' </summary>
        Public Overrides Sub Down()
            DropForeignKey("dbo.DataGridColumnProperties", "ViewContents_ID", "dbo.ViewContents")
            DropForeignKey("dbo.DataGridColumnProperties", "ColumnDefinition_ID", "dbo.ColumnDefinitions")
            DropIndex("dbo.DataGridColumnProperties", New String() { "ViewContents_ID" })
            DropIndex("dbo.DataGridColumnProperties", New String() { "ColumnDefinition_ID" })
            DropTable("dbo.DataGridColumnProperties")
        End Sub
    End Class
End Namespace
