' Adds a required IsCycleDisplay flag to AutoViewConfigs and removes it again on downgrade.
' Because the column's default is true, rows that already exist start out true.
Imports System.Data.Entity.Migrations

Namespace Migrations
    Partial Public NotInheritable Class AddAutoViewConfigIsCycleDisplay
        Inherits DbMigration
    
        Public Overrides Sub Up()
            AddColumn("dbo.AutoViewConfigs", "IsCycleDisplay", Function(c) c.Boolean(nullable := False, defaultValue := True))
        End Sub
        
        Public Overrides Sub Down()
            DropColumn("dbo.AutoViewConfigs", "IsCycleDisplay")
        End Sub
    End Class
End Namespace
