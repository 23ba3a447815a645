' Replaces the AutoOutputs-to-AutoViews foreign key on AutoView_ID. Up recreates it with cascade
' delete, so removing an AutoView removes its outputs, and Down recreates it without cascade.
Imports System.Data.Entity.Migrations

Namespace Migrations
    Partial Public NotInheritable Class ModifyAutoOutputsForeginKey
        Inherits DbMigration
    
        Public Overrides Sub Up()
            DropForeignKey("AutoOutputs", "FK_dbo.AutoOutputs_dbo.AutoViews_AutoView_ID")
            AddForeignKey("AutoOutputs", "AutoView_ID", "AutoViews", "ID", True)
        End Sub
        
        Public Overrides Sub Down()
            ' Drops the key by the same constraint name that Up uses.
            DropForeignKey("AutoOutputs", "FK_dbo.AutoOutputs_dbo.AutoViews_AutoView_ID")
            AddForeignKey("AutoOutputs", "AutoView_ID", "AutoViews", "ID")
        End Sub
    End Class
End Namespace
