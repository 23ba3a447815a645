' Adds a ParametersJson string to AutoViewConfigs and a DefaultValue string to UniqueKeys, and
' drops both on downgrade.
Imports System
Imports System.Data.Entity.Migrations

Namespace Migrations
    Partial Public NotInheritable Class AddParameter
        Inherits DbMigration
    
        Public Overrides Sub Up()
            ' No length is given, so ParametersJson is unbounded, while DefaultValue is capped at
            ' 4000 characters.
            AddColumn("dbo.AutoViewConfigs", "ParametersJson", Function(c) c.String())
            AddColumn("dbo.UniqueKeys", "DefaultValue", Function(c) c.String(maxLength:=4000))
        End Sub
        
        Public Overrides Sub Down()
            DropColumn("dbo.UniqueKeys", "DefaultValue")
            DropColumn("dbo.AutoViewConfigs", "ParametersJson")
        End Sub
    End Class
End Namespace
