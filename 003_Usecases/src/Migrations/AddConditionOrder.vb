' Adds a required integer Order column to dbo.Conditions as one Entity Framework code-first
' migration, and Down removes it again. The migrations runner reads the Id and Target metadata
' through the interface, then calls Up to apply the change or Down to revert it.
Imports System.CodeDom.Compiler
Imports System.Data.Entity.Migrations
Imports System.Data.Entity.Migrations.Infrastructure
Imports System.Resources

Namespace Migrations
    <GeneratedCode("EntityFramework.Migrations", "6.1.3-40302")>
    Public NotInheritable Class AddConditionOrder
        Inherits DbMigration
        Implements IMigrationMetadata

        ''' <summary>
        ''' Looks up the "Target" string in the resource file embedded under this class's type name.
        ''' </summary>
        Private ReadOnly Resources As ResourceManager = New ResourceManager(GetType(AddConditionOrder))

        Private ReadOnly Property IMigrationMetadata_Id As String Implements IMigrationMetadata.Id
            Get
                Return "201507070544535_AddConditionOrder"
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
            ' The column is non-nullable, so every row already in the table must receive a value
            ' when it is added.
            AddColumn("dbo.Conditions", "Order", Function(c) c.Int(nullable := False))
        End Sub

        Public Overrides Sub Down()
            DropColumn("dbo.Conditions", "Order")
        End Sub
    End Class
End Namespace
