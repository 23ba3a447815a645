' Lifts the 4000-character limit on Resources.SQL so longer queries fit. Down restores the limit.
Imports System.Data.Entity.Migrations

Namespace Migrations
Public Partial Class UpgradeSQLColumnLength
    Inherits DbMigration

    Public Overrides Sub Up()
        AlterColumn("dbo.Resources", "SQL", Function(c) c.String())
    End Sub

    Public Overrides Sub Down()
        AlterColumn("dbo.Resources", "SQL", Function(c) c.String(maxLength := 4000))
    End Sub

End Class
End Namespace
