' Adds a required double Radius column to dbo.Contents in an Entity Framework code-first
' migration, and Down removes it. The migrator reads the Id and Target through the interface and
' invokes Up to apply the change or Down to revert it.
Imports System.CodeDom.Compiler
Imports System.Data.Entity.Migrations
Imports System.Data.Entity.Migrations.Infrastructure
Imports System.Resources

Namespace Migrations
    <GeneratedCode("EntityFramework.Migrations", "6.1.3-40302")>
    Public NotInheritable Class AddContentsRadius
        Inherits DbMigration
        Implements IMigrationMetadata

        Private ReadOnly Resources As ResourceManager = New ResourceManager(GetType(AddContentsRadius))

        Private ReadOnly Property IMigrationMetadata_Id As String Implements IMigrationMetadata.Id
            Get
                Return "201506090707466_AddContentsRadius"
            End Get
        End Property

        Private ReadOnly Property IMigrationMetadata_Source As String Implements IMigrationMetadata.Source
            Get
                ' No source model snapshot is supplied for this step; only Target is read from
                ' resources.
                Return Nothing
            End Get
        End Property

        Private ReadOnly Property IMigrationMetadata_Target As String Implements IMigrationMetadata.Target
            Get
                Return Me.Resources.GetString("Target")
            End Get
        End Property

        Public Overrides Sub Up()
            ' Non-nullable, so each existing row must receive a value as the column is added.
            AddColumn("dbo.Contents", "Radius", Function(c) c.Double(nullable := False))
        End Sub

        Public Overrides Sub Down()
            DropColumn("dbo.Contents", "Radius")
        End Sub
    End Class
End Namespace
