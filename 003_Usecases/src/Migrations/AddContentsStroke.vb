' Adds two columns to dbo.Contents in one Entity Framework code-first migration: a string Stroke
' with a default value and a required double StrokeThickness. Up creates both and Down drops them
' again. The interface properties hand the runner its Id and the Source and Target snapshots from
' resources.
Imports System.CodeDom.Compiler
Imports System.Data.Entity.Migrations
Imports System.Data.Entity.Migrations.Infrastructure
Imports System.Resources

Namespace Migrations
    <GeneratedCode("EntityFramework.Migrations", "6.1.3-40302")>
    Public NotInheritable Class AddContentsStroke
        Inherits DbMigration
        Implements IMigrationMetadata

        Private ReadOnly Resources As ResourceManager = New ResourceManager(GetType(AddContentsStroke))

        Private ReadOnly Property IMigrationMetadata_Id As String Implements IMigrationMetadata.Id
            Get
                Return "201506091103238_AddContentsStroke"
            End Get
        End Property

        Private ReadOnly Property IMigrationMetadata_Source As String Implements IMigrationMetadata.Source
            Get
                Return Me.Resources.GetString("Source")
            End Get
        End Property

        Private ReadOnly Property IMigrationMetadata_Target As String Implements IMigrationMetadata.Target
            Get
                Return Me.Resources.GetString("Target")
            End Get
        End Property

        Public Overrides Sub Up()
            ' String columns are nullable unless stated otherwise; the database default fills
            ' Stroke for rows that omit it, and values are capped at 4000 characters.
            AddColumn("dbo.Contents", "Stroke", Function(c) c.String(maxLength := 4000, defaultValue := "#FF000000"))
            AddColumn("dbo.Contents", "StrokeThickness", Function(c) c.Double(nullable := False))
        End Sub

        Public Overrides Sub Down()
            ' The drops run in the reverse order of the adds in Up.
            DropColumn("dbo.Contents", "StrokeThickness")
            DropColumn("dbo.Contents", "Stroke")
        End Sub
    End Class
End Namespace
