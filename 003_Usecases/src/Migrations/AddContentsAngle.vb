' Adds a required floating-point Angle column to dbo.Contents when applied and drops it when
' reverted, as one Entity Framework code-first migration. The runner takes the Id and the Source
' and Target model snapshots through the interface, then calls Up or Down.
Imports System.CodeDom.Compiler
Imports System.Data.Entity.Migrations
Imports System.Data.Entity.Migrations.Infrastructure
Imports System.Resources

Namespace Migrations
    <GeneratedCode("EntityFramework.Migrations", "6.1.3-40302")>
    Public NotInheritable Class AddContentsAngle
        Inherits DbMigration
        Implements IMigrationMetadata

        Private ReadOnly Resources As ResourceManager = New ResourceManager(GetType(AddContentsAngle))

        Private ReadOnly Property IMigrationMetadata_Id As String Implements IMigrationMetadata.Id
            Get
                ' Entity Framework records this Id in its migrations history once the step is
                ' applied, so changing it makes the step look unapplied.
                Return "201506230943229_AddContentsAngle"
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
            ' A required double, so each existing row needs a value at the moment the column is
            ' created.
            AddColumn("dbo.Contents", "Angle", Function(c) c.Double(nullable := False))
        End Sub

        Public Overrides Sub Down()
            DropColumn("dbo.Contents", "Angle")
        End Sub
    End Class
End Namespace
