' Replaces the BindSettings-to-ColumnDefinitions foreign key on BindColmun_ID. Up recreates it
' with cascade delete, so deleting a ColumnDefinition deletes its bind settings, and Down
' recreates it with cascade turned off.
Imports System.Data.Entity.Migrations

Namespace Migrations
    Partial Public NotInheritable Class ModifyBindSettingsForeignKey
        Inherits DbMigration
    
        Public Overrides Sub Up()
            DropForeignKey("BindSettings", "FK_dbo.BindSettings_dbo.ColumnDefinitions_BindColmun_ID")
            AddForeignKey("BindSettings", "BindColmun_ID", "ColumnDefinitions", "ID", True)
        End Sub
        
        Public Overrides Sub Down()
            DropForeignKey("BindSettings", "FK_dbo.BindSettings_dbo.ColumnDefinitions_BindColmun_ID")
            AddForeignKey("BindSettings", "BindColmun_ID", "ColumnDefinitions", "ID", False)
        End Sub
    End Class
End Namespace
