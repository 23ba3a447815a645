' Adds a required integer RotateAnimation column to dbo.Contents as an Entity Framework code-first
' migration and drops it on rollback. The interface properties give the runner its Id and Target
' snapshot; Up applies the change and Down undoes it.
Imports System.CodeDom.Compiler
Imports System.Data.Entity.Migrations
Imports System.Data.Entity.Migrations.Infrastructure
Imports System.Resources

Namespace Migrations
    <GeneratedCode("EntityFramework.Migrations", "6.1.3-40302")>
    Public NotInheritable Class AddContentsRotateAnimation
        Inherits DbMigration
        Implements IMigrationMetadata

        Private ReadOnly Resources As ResourceManager = New ResourceManager(GetType(AddContentsRotateAnimation))

        Private ReadOnly Property IMigrationMetadata_Id As String Implements IMigrationMetadata.Id
            Get
                ' This is the key stored in the migrations history, and migrations are applied in
                ' the order of this string, so it must stay unique.
                Return "201506220633056_AddContentsRotateAnimation"
            End Get
        End Property

        Private ReadOnly Property IMigrationMetadata_Source As String Implements IMigrationMetadata.Source
            Get
                Return Nothing
            End Get
        End Property

        Private ReadOnly Property IMigrationMetadata_Target As String Implements IMigrationMetadata.Target
            Get
                Return Me.Resources.GetString("Target")
            End Get
        End Property

        Public Overrides Sub Up()
            AddColumn("dbo.Contents", "RotateAnimation", Function(c) c.Int(nullable := False))
        End Sub

        Public Overrides Sub Down()
            ' The exact inverse of Up, restoring the table to its earlier shape.
            DropColumn("dbo.Contents", "RotateAnimation")
        End Sub
    End Class
End Namespace
