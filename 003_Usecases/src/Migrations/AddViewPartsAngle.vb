' Adds a non-null double column Angle to the ViewParts table, and Down drops it again. Entity
' Framework reads the id and the target model from the metadata properties. It uses them to order
' this migration and to compare it with the current model.
Imports System.Data.Entity.Migrations
Imports System.Data.Entity.Migrations.Infrastructure
Imports System.Resources

Namespace Migrations
    ''' <summary>
    ''' Works on ViewParts, whose Angle the model holds and no earlier migration adds.
    ''' </summary>
    Public NotInheritable Class AddViewPartsAngle
        Inherits DbMigration
        Implements IMigrationMetadata

        Private ReadOnly Resources As ResourceManager = New ResourceManager(GetType(AddViewPartsAngle))

        Private ReadOnly Property IMigrationMetadata_Id As String Implements IMigrationMetadata.Id
            Get
                ' Recorded in the migrations history table; migrations run in the order of these
                ' ids, so this one must stay unique and unchanged once applied.
                Return "202612250000000_AddViewPartsAngle"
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
            ' Through SQLiteMigrationSqlGenerator this becomes ALTER TABLE "ViewParts" ADD COLUMN
            ' "Angle" float NOT NULL DEFAULT 0, and the default fills existing rows.
            AddColumn("dbo.ViewParts", "Angle", Function(c) c.Double(nullable := False))
        End Sub

        Public Overrides Sub Down()
            ' Reverses Up.
            DropColumn("dbo.ViewParts", "Angle")
        End Sub
    End Class
End Namespace
