' Defines the first database schema migration for Entity Framework: it builds twelve tables with
' their keys, indexes and foreign keys, and it can remove them again. The migrator calls Up to
' apply the migration and Down to reverse it. The three metadata properties tell the migrator
' which migration this is and which model it produces. The Target snapshot is read from the
' class's embedded resources, so this code and its resource file must stay together. Up can add
' foreign keys that point at tables created later in the same method, such as Views and AutoViews.
' Down removes constraints before the tables they join.
Imports System.CodeDom.Compiler
Imports System.Data.Entity.Migrations
Imports System.Data.Entity.Migrations.Infrastructure
Imports System.Resources

Namespace Migrations
    ''' <summary>
    ''' The class is sealed and derives from DbMigration, so the migrator can create it and call Up
    ''' or Down. Implementing IMigrationMetadata lets it supply its own id and model snapshots.
    ''' </summary>
    <GeneratedCode("EntityFramework.Migrations", "6.1.3-40302")>
    Public NotInheritable Class InitialModels
        Inherits DbMigration
        Implements IMigrationMetadata

        ''' <summary>
        ''' Reads the resource file embedded for this exact type, so the snapshot text lives beside
        ''' the code and not inline. If the class is renamed or moved to another namespace, the
        ''' resource must move with it or the lookup fails.
        ''' </summary>
        Private ReadOnly Resources As New ResourceManager(GetType(InitialModels))

        ''' <summary>
        ''' The migrator records this id in its history table and sorts migrations by it, so the
        ''' leading digits set the order. Changing the string makes an applied database think this
        ''' migration has not run.
        ''' </summary>
        Private ReadOnly Property IMigrationMetadata_Id() As String Implements IMigrationMetadata.Id
            Get
                Return "201506090705209_InitialModels"
            End Get
        End Property

        ''' <summary>
        ''' Nothing marks this as the first migration: there is no earlier model snapshot to compare
        ''' against.
        ''' </summary>
        Private ReadOnly Property IMigrationMetadata_Source() As String Implements IMigrationMetadata.Source
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Returns the stored snapshot of the model as it stands after Up. The next scaffolded
        ''' migration is computed as the difference from this value, so it must not be edited by
        ''' hand.
        ''' </summary>
        Private ReadOnly Property IMigrationMetadata_Target() As String Implements IMigrationMetadata.Target
            Get
                Return Resources.GetString("Target")
            End Get
        End Property
    
        ''' <summary>
        ''' Each CreateTable chain declares the columns through the builder c, then adds the primary
        ''' key, the foreign keys and the indexes on those keys. Integer columns built with nullable
        ''' := False become NOT NULL, and identity := True makes ID database-generated. A string
        ''' with maxLength := 4000 is bounded, while a bare c.String() has no length limit on SQL
        ''' Server.
        ''' </summary>
        Public Overrides Sub Up()
            ' Links a View to an AutoView with an ordering and a refresh value. Both keys cascade,
            ' so deleting either parent row deletes the config row.
            CreateTable(
                "dbo.AutoViewConfigs",
                Function(c) New With
                    {
                        .ID = c.Int(nullable := False, identity := True),
                        .DisplayOrder = c.Int(nullable := False),
                        .RefreshCycle = c.Int(nullable := False),
                        .View_ID = c.Int(nullable := False),
                        .AutoView_ID = c.Int(nullable := False)
                    }) _
                .PrimaryKey(Function(t) t.ID) _
                .ForeignKey("dbo.Views", Function(t) t.View_ID, cascadeDelete := True) _
                .ForeignKey("dbo.AutoViews", Function(t) t.AutoView_ID, cascadeDelete := True) _
                .Index(Function(t) t.View_ID) _
                .Index(Function(t) t.AutoView_ID)
            
            ' OutlineImage has no length cap, unlike the other text columns, so it can hold large
            ' values.
            CreateTable(
                "dbo.Views",
                Function(c) New With
                    {
                        .ID = c.Int(nullable := False, identity := True),
                        .Title = c.String(maxLength := 4000),
                        .Memo = c.String(maxLength := 4000),
                        .Width = c.Int(nullable := False),
                        .Height = c.Int(nullable := False),
                        .OutlineImage = c.String()
                    }) _
                .PrimaryKey(Function(t) t.ID)
            
            ' Resource_ID is left nullable and has no cascade, so a part can exist without a
            ' resource, and a resource that is still referenced here cannot be deleted. View_ID
            ' cascades: deleting a View removes its parts, and through them their ViewContents,
            ' UniqueKeys, BindSettings and Conditions.
            CreateTable(
                "dbo.ViewParts",
                Function(c) New With
                    {
                        .ID = c.Int(nullable := False, identity := True),
                        .ViewPartsType = c.Int(nullable := False),
                        .Top = c.Int(nullable := False),
                        .Left = c.Int(nullable := False),
                        .Width = c.Int(nullable := False),
                        .Height = c.Int(nullable := False),
                        .OriginalWidth = c.Int(nullable := False),
                        .OriginalHeight = c.Int(nullable := False),
                        .ZIndex = c.Int(nullable := False),
                        .Resource_ID = c.Int(),
                        .View_ID = c.Int(nullable := False)
                    }) _
                .PrimaryKey(Function(t) t.ID) _
                .ForeignKey("dbo.Resources", Function(t) t.Resource_ID) _
                .ForeignKey("dbo.Views", Function(t) t.View_ID, cascadeDelete := True) _
                .Index(Function(t) t.Resource_ID) _
                .Index(Function(t) t.View_ID)
            
            ' A resource row holds either a file path with delimiter settings or an SQL text with
            ' a connection, as chosen by the integer type columns. Its column definitions cascade
            ' from it.
            CreateTable(
                "dbo.Resources",
                Function(c) New With
                    {
                        .ID = c.Int(nullable := False, identity := True),
                        .Title = c.String(maxLength := 4000),
                        .Memo = c.String(maxLength := 4000),
                        .FilePath = c.String(maxLength := 4000),
                        .SQL = c.String(maxLength := 4000),
                        .FileDelimiterType = c.Int(nullable := False),
                        .AnyDelimiter = c.String(maxLength := 4000),
                        .IsEnclosed = c.Boolean(nullable := False),
                        .Connection = c.String(maxLength := 4000),
                        .DataStoreType = c.Int(nullable := False)
                    }) _
                .PrimaryKey(Function(t) t.ID)
            
            ' The bracketed [Key] escapes a Visual Basic keyword, so the column is still named
            ' Key.
            CreateTable(
                "dbo.ColumnDefinitions",
                Function(c) New With
                    {
                        .ID = c.Int(nullable := False, identity := True),
                        .SampleData = c.String(maxLength := 4000),
                        .[Key] = c.Boolean(nullable := False),
                        .ColumnName = c.String(maxLength := 4000),
                        .Resource_ID = c.Int(nullable := False)
                    }) _
                .PrimaryKey(Function(t) t.ID) _
                .ForeignKey("dbo.Resources", Function(t) t.Resource_ID, cascadeDelete := True) _
                .Index(Function(t) t.Resource_ID)
            
            ' Cascades from both ColumnDefinitions and ViewParts, so a key value disappears when
            ' either its column or its part is deleted.
            CreateTable(
                "dbo.UniqueKeys",
                Function(c) New With
                    {
                        .ID = c.Int(nullable := False, identity := True),
                        .Value = c.String(maxLength := 4000),
                        .ColumnDefinition_ID = c.Int(nullable := False),
                        .ViewParts_ID = c.Int(nullable := False)
                    }) _
                .PrimaryKey(Function(t) t.ID) _
                .ForeignKey("dbo.ColumnDefinitions", Function(t) t.ColumnDefinition_ID, cascadeDelete := True) _
                .ForeignKey("dbo.ViewParts", Function(t) t.ViewParts_ID, cascadeDelete := True) _
                .Index(Function(t) t.ColumnDefinition_ID) _
                .Index(Function(t) t.ViewParts_ID)
            
            ' Holds the positioned child elements of a ViewPart. The layout columns mirror those
            ' of ViewParts, and ZIndex sets the stacking order.
            CreateTable(
                "dbo.ViewContents",
                Function(c) New With
                    {
                        .ID = c.Int(nullable := False, identity := True),
                        .ViewContentsType = c.Int(nullable := False),
                        .Name = c.String(maxLength := 4000),
                        .Top = c.Int(nullable := False),
                        .Left = c.Int(nullable := False),
                        .Width = c.Int(nullable := False),
                        .Height = c.Int(nullable := False),
                        .ZIndex = c.Int(nullable := False),
                        .ViewParts_ID = c.Int(nullable := False)
                    }) _
                .PrimaryKey(Function(t) t.ID) _
                .ForeignKey("dbo.ViewParts", Function(t) t.ViewParts_ID, cascadeDelete := True) _
                .Index(Function(t) t.ViewParts_ID)
            
            ' BindColmun_ID keeps its spelling because it is the real column name. Renaming it
            ' here alone would break the mapping. It is nullable with no cascade, so a setting may
            ' use only DefaultValue, and a referenced column definition cannot be deleted.
            CreateTable(
                "dbo.BindSettings",
                Function(c) New With
                    {
                        .ID = c.Int(nullable := False, identity := True),
                        .BindSettingType = c.Int(nullable := False),
                        .DefaultValue = c.String(),
                        .BindColmun_ID = c.Int(),
                        .ViewContents_ID = c.Int(nullable := False)
                    }) _
                .PrimaryKey(Function(t) t.ID) _
                .ForeignKey("dbo.ColumnDefinitions", Function(t) t.BindColmun_ID) _
                .ForeignKey("dbo.ViewContents", Function(t) t.ViewContents_ID, cascadeDelete := True) _
                .Index(Function(t) t.BindColmun_ID) _
                .Index(Function(t) t.ViewContents_ID)
            
            ' Each condition belongs to one BindSetting through a required key and is removed with
            ' it. ConditionValue has no length cap, while SettingValue is capped at 4000.
            CreateTable(
                "dbo.Conditions",
                Function(c) New With
                    {
                        .ID = c.Int(nullable := False, identity := True),
                        .Name = c.String(maxLength := 4000),
                        .ConditionValue = c.String(),
                        .Comparison = c.Int(nullable := False),
                        .SettingValue = c.String(maxLength := 4000),
                        .BindSetting_ID = c.Int(nullable := False)
                    }) _
                .PrimaryKey(Function(t) t.ID) _
                .ForeignKey("dbo.BindSettings", Function(t) t.BindSetting_ID, cascadeDelete := True) _
                .Index(Function(t) t.BindSetting_ID)
            
            ' AutoViews is created after AutoViewConfigs even though AutoViewConfigs references
            ' it.
            CreateTable(
                "dbo.AutoViews",
                Function(c) New With
                    {
                        .ID = c.Int(nullable := False, identity := True),
                        .Title = c.String(maxLength := 4000),
                        .Memo = c.String(maxLength := 4000)
                    }) _
                .PrimaryKey(Function(t) t.ID)
            
            ' Holds the display elements of a Part: font, text, image, colour, opacity and chart
            ' value paths. FontSize and Opacity are required doubles, so every row must supply
            ' numbers for them.
            CreateTable(
                "dbo.Contents",
                Function(c) New With
                    {
                        .ID = c.Int(nullable := False, identity := True),
                        .ContentsType = c.Int(nullable := False),
                        .Name = c.String(maxLength := 4000),
                        .Top = c.Int(nullable := False),
                        .Left = c.Int(nullable := False),
                        .Width = c.Int(nullable := False),
                        .Height = c.Int(nullable := False),
                        .ZIndex = c.Int(nullable := False),
                        .FontSize = c.Double(nullable := False),
                        .FontFamily = c.String(maxLength := 4000),
                        .FontStyle = c.String(maxLength := 4000),
                        .FontWeight = c.String(maxLength := 4000),
                        .Text = c.String(maxLength := 4000),
                        .TextAlignment = c.Int(nullable := False),
                        .ImageSource = c.String(),
                        .ImageStretch = c.Int(nullable := False),
                        .Foreground = c.String(maxLength := 4000),
                        .Fill = c.String(maxLength := 4000),
                        .Opacity = c.Double(nullable := False),
                        .IndependentValuePath = c.String(maxLength := 4000),
                        .DependentValuePath = c.String(maxLength := 4000),
                        .Parts_ID = c.Int(nullable := False)
                    }) _
                .PrimaryKey(Function(t) t.ID) _
                .ForeignKey("dbo.Parts", Function(t) t.Parts_ID, cascadeDelete := True) _
                .Index(Function(t) t.Parts_ID)
            
            ' Has the same column layout as Views, but it is a separate table referenced only by
            ' Contents.
            CreateTable(
                "dbo.Parts",
                Function(c) New With
                    {
                        .ID = c.Int(nullable := False, identity := True),
                        .Title = c.String(maxLength := 4000),
                        .Memo = c.String(maxLength := 4000),
                        .Width = c.Int(nullable := False),
                        .Height = c.Int(nullable := False),
                        .OutlineImage = c.String()
                    }) _
                .PrimaryKey(Function(t) t.ID)
            
        End Sub
        
        ''' <summary>
        ''' Reverses Up in three passes: foreign keys, then indexes, then tables. SQL Server refuses
        ''' to drop a table that another table's foreign key still references. Every constraint is
        ''' therefore removed first, which lets the tables be dropped in any order afterwards.
        ''' </summary>
        Public Overrides Sub Down()
            ' Each call names the dependent table, its key column and the principal table, which
            ' matches a constraint added in Up.
            DropForeignKey("dbo.Contents", "Parts_ID", "dbo.Parts")
            DropForeignKey("dbo.AutoViewConfigs", "AutoView_ID", "dbo.AutoViews")
            DropForeignKey("dbo.AutoViewConfigs", "View_ID", "dbo.Views")
            DropForeignKey("dbo.ViewParts", "View_ID", "dbo.Views")
            DropForeignKey("dbo.ViewContents", "ViewParts_ID", "dbo.ViewParts")
            DropForeignKey("dbo.BindSettings", "ViewContents_ID", "dbo.ViewContents")
            DropForeignKey("dbo.Conditions", "BindSetting_ID", "dbo.BindSettings")
            DropForeignKey("dbo.BindSettings", "BindColmun_ID", "dbo.ColumnDefinitions")
            DropForeignKey("dbo.UniqueKeys", "ViewParts_ID", "dbo.ViewParts")
            DropForeignKey("dbo.UniqueKeys", "ColumnDefinition_ID", "dbo.ColumnDefinitions")
            DropForeignKey("dbo.ViewParts", "Resource_ID", "dbo.Resources")
            DropForeignKey("dbo.ColumnDefinitions", "Resource_ID", "dbo.Resources")
            ' The index names are derived from the table and the column array. They must match the
            ' Index calls in Up, or the drop finds nothing to remove.
            DropIndex("dbo.Contents", New String() { "Parts_ID" })
            DropIndex("dbo.Conditions", New String() { "BindSetting_ID" })
            DropIndex("dbo.BindSettings", New String() { "ViewContents_ID" })
            DropIndex("dbo.BindSettings", New String() { "BindColmun_ID" })
            DropIndex("dbo.ViewContents", New String() { "ViewParts_ID" })
            DropIndex("dbo.UniqueKeys", New String() { "ViewParts_ID" })
            DropIndex("dbo.UniqueKeys", New String() { "ColumnDefinition_ID" })
            DropIndex("dbo.ColumnDefinitions", New String() { "Resource_ID" })
            DropIndex("dbo.ViewParts", New String() { "View_ID" })
            DropIndex("dbo.ViewParts", New String() { "Resource_ID" })
            DropIndex("dbo.AutoViewConfigs", New String() { "AutoView_ID" })
            DropIndex("dbo.AutoViewConfigs", New String() { "View_ID" })
            ' Every foreign key is gone by this point, so Parts can be dropped before Contents,
            ' which once referenced it.
            DropTable("dbo.Parts")
            DropTable("dbo.Contents")
            DropTable("dbo.AutoViews")
            DropTable("dbo.Conditions")
            DropTable("dbo.BindSettings")
            DropTable("dbo.ViewContents")
            DropTable("dbo.UniqueKeys")
            DropTable("dbo.ColumnDefinitions")
            DropTable("dbo.Resources")
            DropTable("dbo.ViewParts")
            DropTable("dbo.Views")
            ' After this call the schema is back to its state before the migration, and any data
            ' in these tables is lost.
            DropTable("dbo.AutoViewConfigs")
        End Sub
    End Class
End Namespace
