' Up adds a required integer BlinkAnimation column to dbo.Contents and Down drops it, as one
' Entity Framework code-first migration. The migrator reads the Id and the Source and Target
' snapshots, which come from this class's resource file, before running either method.
Imports System.CodeDom.Compiler
Imports System.Data.Entity.Migrations
Imports System.Data.Entity.Migrations.Infrastructure
Imports System.Resources

Namespace Migrations
    <GeneratedCode("EntityFramework.Migrations", "6.1.3-40302")>
    Public NotInheritable Class AddContentsBlinkAnimation
        Inherits DbMigration
        Implements IMigrationMetadata

        ''' <summary>
        ''' Resource strings are looked up by the type's full name, so the .resx file must stay
        ''' paired with this class.
        ''' </summary>
        Private ReadOnly Resources As ResourceManager = New ResourceManager(GetType(AddContentsBlinkAnimation))

        Private ReadOnly Property IMigrationMetadata_Id As String Implements IMigrationMetadata.Id
            Get
                Return "201506240236020_AddContentsBlinkAnimation"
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
            AddColumn("dbo.Contents", "BlinkAnimation", Function(c) c.Int(nullable := False))
        End Sub

        Public Overrides Sub Down()
            ' Dropping the column discards any values stored in it.
            DropColumn("dbo.Contents", "BlinkAnimation")
        End Sub
    End Class
End Namespace
