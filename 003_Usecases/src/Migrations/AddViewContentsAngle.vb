' Adds a required double Angle column to dbo.ViewContents as an Entity Framework code-first
' migration, and Down removes it again. The runner reads the Id and Target snapshot through the
' interface and calls Up to apply the change or Down to roll it back.
Imports System.CodeDom.Compiler
Imports System.Data.Entity.Migrations
Imports System.Data.Entity.Migrations.Infrastructure
Imports System.Resources

Namespace Migrations
    <GeneratedCode("EntityFramework.Migrations", "6.1.3-40302")>
    Public NotInheritable Class AddViewContentsAngle
        Inherits DbMigration
        Implements IMigrationMetadata

        Private ReadOnly Resources As ResourceManager = New ResourceManager(GetType(AddViewContentsAngle))

        Private ReadOnly Property IMigrationMetadata_Id As String Implements IMigrationMetadata.Id
            Get
                Return "201506240529582_AddViewContentsAngle"
            End Get
        End Property

        Private ReadOnly Property IMigrationMetadata_Source As String Implements IMigrationMetadata.Source
            Get
                Return Nothing
            End Get
        End Property

        Private ReadOnly Property IMigrationMetadata_Target As String Implements IMigrationMetadata.Target
            Get
                ' The serialized model as it stands after this migration, which Entity Framework
                ' compares with the current model to detect pending changes.
                Return Me.Resources.GetString("Target")
            End Get
        End Property

        Public Overrides Sub Up()
            AddColumn("dbo.ViewContents", "Angle", Function(c) c.Double(nullable := False))
        End Sub

        Public Overrides Sub Down()
            ' Removes the column together with any data in it.
            DropColumn("dbo.ViewContents", "Angle")
        End Sub
    End Class
End Namespace
