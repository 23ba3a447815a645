' Adds a required integer MoveAnimation column to Contents and drops it again when the migration
' is reverted.
Imports System
Imports System.Data.Entity.Migrations

Namespace Migrations
    Partial Public NotInheritable Class ModifyContentsAddMoveAnimation
        Inherits DbMigration
    
        Public Overrides Sub Up()
            AddColumn("dbo.Contents", "MoveAnimation", Function(c) c.Int(nullable := False))
        End Sub
        
        Public Overrides Sub Down()
            DropColumn("dbo.Contents", "MoveAnimation")
        End Sub
    End Class
End Namespace
