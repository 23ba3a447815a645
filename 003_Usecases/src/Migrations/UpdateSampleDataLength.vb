' Removes the 4000-character limit on ColumnDefinitions.SampleData. Down restores the limit, which
' can fail on longer stored values.
Imports System.Data.Entity.Migrations

Namespace Migrations
Public Partial Class UpdateSampleDataLength
    Inherits DbMigration

    Public Overrides Sub Up()
        AlterColumn("dbo.ColumnDefinitions", "SampleData", Function(c) c.String())
    End Sub

    Public Overrides Sub Down()
        AlterColumn("dbo.ColumnDefinitions", "SampleData", Function(c) c.String(maxLength := 4000))
    End Sub

End Class
End Namespace
