' Adds a required integer DisplayFormat column to DataGridColumnProperties and removes it on
' downgrade.
Imports System
Imports System.Data.Entity.Migrations

Namespace Migrations
    Partial Public NotInheritable Class AddDataGridColumnPropertyDisplayFormat
        Inherits DbMigration
    
        Public Overrides Sub Up()
            ' No default is given, so rows that already exist receive the integer type's default
            ' of 0.
            AddColumn("dbo.DataGridColumnProperties", "DisplayFormat", Function(c) c.Int(nullable := False))
        End Sub
        
        Public Overrides Sub Down()
            DropColumn("dbo.DataGridColumnProperties", "DisplayFormat")
        End Sub
    End Class
End Namespace
