' Adds a string Sort column and a required boolean Order column to dbo.ViewParts in one Entity
' Framework code-first migration, and Down removes both. The runner gets the Id and the Source and
' Target snapshots, read from this class's resources, through the interface properties.
Imports System.CodeDom.Compiler
Imports System.Data.Entity.Migrations
Imports System.Data.Entity.Migrations.Infrastructure
Imports System.Resources

Namespace Migrations
    <GeneratedCode("EntityFramework.Migrations", "6.1.3-40302")>
    Public NotInheritable Class AddViewPartsSort
        Inherits DbMigration
        Implements IMigrationMetadata

        Private ReadOnly Resources As ResourceManager = New ResourceManager(GetType(AddViewPartsSort))

        Private ReadOnly Property IMigrationMetadata_Id As String Implements IMigrationMetadata.Id
            Get
                Return "201506100851010_AddViewPartsSort"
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
            ' A nullable string of up to 4000 characters, so existing rows simply hold null.
            AddColumn("dbo.ViewParts", "Sort", Function(c) c.String(maxLength := 4000))
            ' A required boolean, so each existing row needs a value when the column is added.
            AddColumn("dbo.ViewParts", "Order", Function(c) c.Boolean(nullable := False))
        End Sub

        Public Overrides Sub Down()
            ' The drops mirror Up in reverse order.
            DropColumn("dbo.ViewParts", "Order")
            DropColumn("dbo.ViewParts", "Sort")
        End Sub
    End Class
End Namespace
