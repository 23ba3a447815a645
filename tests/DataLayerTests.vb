' These tests exercise the settings database through the datastore services, each against a
' freshly migrated SQLite file in its own temporary folder. The constructor points XDG_CONFIG_HOME
' at that folder, drops the shared SettingContext and runs the migration initializer, and Dispose
' drops the context again and empties the SQLite connection pools. Every test goes through the
' static SettingContext.DbContext and a process-wide environment variable, which is why parallel
' test runs are turned off for the assembly. Many tests call ClearDbContext between saving and
' reading back, so the assertions run against what was stored. SaveResource is the shared way to
' put a resource with named columns into the database.
Imports System.Data.SQLite
Imports System.IO
Imports Models
Imports Usecases

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The settings database, migrated as the program migrates it at start, in a new folder for each
''' test (Mono takes the application data folder from XDG_CONFIG_HOME).
''' </summary>
Public Class DataLayerTests
    Implements IDisposable

    ''' <summary>
    ''' A new GUID for each test class instance, so each test gets a folder, and a database file,
    ''' that no other test has touched.
    ''' </summary>
    Private ReadOnly Home As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())

    ''' <summary>
    ''' The order matters: the variable must be set before the initializer runs, since the database
    ''' path comes from the application data folder, and the context left by an earlier test is
    ''' dropped before migration.
    ''' </summary>
    Public Sub New()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Home)
        SettingContext.ClearDbContext()
        MigrateService.SetInitializer()
    End Sub

    ''' <summary>
    ''' Clearing the pools lets go of pooled connections to this test's database file; the temporary
    ''' folder itself is left in place.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        SettingContext.ClearDbContext()
        SQLiteConnection.ClearAllPools()
    End Sub

    ''' <summary>
    ''' Each column name is mapped to an empty value, so SaveResource("Sales", "Name", "Count") adds
    ''' {"Name": "", "Count": ""}; the resource is saved at once and returned so callers can use its
    ''' ID.
    ''' </summary>
    Private Function SaveResource(title As String, ParamArray columns As String()) As Resource
        Dim r = Resource.Create()
        r.Title = title
        r.AddColumns(columns.ToDictionary(Function(c) c, Function(c) ""))
        Dim service = New ResourceDatastoreService()
        service.InsertOrUpdateResources({r})
        service.SaveChanges()
        Return r
    End Function

    <Fact>
    Public Sub MigratesANewDatabaseToTheLatestVersion()
        ' The path under Home shows the environment variable took effect; the history row count
        ' must equal the number of DbMigration types in Usecases.Migrations, so every migration
        ' was applied exactly once.
        Assert.StartsWith(Home, ApplicationPathService.GetDatabasePath)
        Assert.True(File.Exists(ApplicationPathService.GetDatabasePath))
        Dim applied = SettingContext.DbContext.Database.SqlQuery(Of Integer)("SELECT COUNT(*) FROM __MigrationHistory").Single()
        Assert.Equal(GetType(SettingContext).Assembly.GetTypes().Count(Function(t) t.Namespace = "Usecases.Migrations" AndAlso t.BaseType Is GetType(System.Data.Entity.Migrations.DbMigration)), applied)
        Assert.Empty(New ResourceDatastoreService().GetResources())
    End Sub

    <Fact>
    Public Sub ResourcesAreAddedEditedAndDeleted()
        Dim service = New ResourceDatastoreService()
        Dim id = SaveResource("Sales", "Name", "Count").ID

        Dim stored = service.GetResources().Single()
        ' Columns come back in the order they were given to SaveResource.
        Assert.Equal({"Name", "Count"}, stored.ColumnDefinitions.Select(Function(c) c.ColumnName))
        stored.Title = "Sales 2"
        service.InsertOrUpdateResources({stored})
        service.SaveChanges()
        Assert.Equal("Sales 2", service.GetResource(id).Title)

        service.DeleteResources({service.GetResource(id)})
        service.SaveChanges()
        Assert.Empty(service.GetResources())
        ' Deleting the resource also removes its column definitions from the table.
        Assert.Empty(SettingContext.DbContext.ColumnDefinitions)
    End Sub

    <Fact>
    Public Sub KeyColumnsOfAResourceBecomeTheUniqueKeysOfItsViewParts()
        Dim resources = New ResourceDatastoreService()
        Dim views = New ViewDatastoreService()
        Dim resourceId = SaveResource("Sales", "Name", "Count").ID
        Dim view = Models.View.Create()
        view.Title = "Board"
        view.AddViewParts(ViewParts.ViewPartsTypes.DataGrid, 0, 0, 100, 100)
        view.ViewParts(0).Resource = resources.GetResource(resourceId)
        views.InsertOrUpdateViews({view})
        views.SaveChanges()
        ' Dropping the context here makes the key edits below start from a resource read back from
        ' the database.
        SettingContext.ClearDbContext()

        Dim r = resources.GetResources().Single()
        r.ColumnDefinitions.Single(Function(c) c.ColumnName = "Name").Key = True
        resources.InsertOrUpdateResources({r})
        resources.SaveChanges()
        ' Marking Name as key makes it the single unique key column of the view part that uses
        ' this resource.
        Assert.Equal("Name", views.GetView(view.ID).ViewParts.Single().UniqueKey.Single().ColumnDefinition.ColumnName)

        r = resources.GetResources().Single()
        ' Count becomes the only key and Name stops being one; the assertion below expects the
        ' part's unique key to hold just Count, so the old key is replaced rather than added to.
        r.ColumnDefinitions.ForEach(Sub(c) c.Key = (c.ColumnName = "Count"))
        resources.InsertOrUpdateResources({r})
        resources.SaveChanges()
        Assert.Equal("Count", views.GetView(view.ID).ViewParts.Single().UniqueKey.Single().ColumnDefinition.ColumnName)
    End Sub

    <Fact>
    Public Sub PartsAreSavedClonedAndDeleted()
        Dim service = New PartsDatastoreService()
        Dim parts = Models.Parts.Create()
        parts.Title = "Gauge"
        parts.AddContents(Contents.ContentsTypes.Text, 0, 0, 50, 20, "Label")
        parts.AddContents(Contents.ContentsTypes.Rectangle, 20, 0, 50, 20)
        service.InsertOrUpdateParts({parts})
        service.SaveChanges()

        ' The clone is saved under a new ID and carries both contents of the original.
        Dim clone = service.CloneParts(parts)
        service.SaveChanges()
        Assert.NotEqual(parts.ID, clone.ID)
        Assert.Equal(2, service.GetParts(clone.ID).Contents.Count)

        service.DeleteParts({parts})
        service.SaveChanges()
        ' After the delete, only the clone remains, and the two rows left in Contents are the
        ' clone's, so deleting parts also deleted their contents.
        service.RejectChanges()
        Assert.Equal({clone.ID}, service.GetParts().Select(Function(c) c.ID))
        Assert.Equal(2, SettingContext.DbContext.Contents.Count())
    End Sub

    <Fact>
    Public Sub ViewsAreSavedReadWithTheirPartsAndDeleted()
        Dim service = New ViewDatastoreService()
        Dim view = Models.View.Create()
        view.Title = "Board"
        view.AddViewParts(ViewParts.ViewPartsTypes.Text, 0, 0, 100, 20, name:="Caption")
        view.AddViewParts(ViewParts.ViewPartsTypes.PartsList, 30, 0, 100, 20, Models.Parts.Create())
        service.InsertOrUpdateViews({view})
        service.SaveChanges()
        service.RejectChanges()

        Dim stored = service.GetView(view.ID)
        ' ZIndex follows the order of AddViewParts calls, starting at 1.
        Assert.Equal({1, 2}, stored.ViewParts.Select(Function(c) c.ZIndex).OrderBy(Function(c) c))
        Assert.Equal("Caption", stored.ViewParts.Single(Function(c) c.ZIndex = 1).ViewContents.Single().Name)
        ' The PartsList part is stored 210 wide, not the 100 passed to AddViewParts.
        Assert.Equal(210, stored.ViewParts.Single(Function(c) c.ZIndex = 2).Width)

        service.DeleteViews({stored})
        service.SaveChanges()
        ' GetView gives Nothing for a deleted view, and its contents are gone from the table.
        Assert.Null(service.GetView(view.ID))
        Assert.Empty(SettingContext.DbContext.ViewContents)
    End Sub

    <Fact>
    Public Sub AViewIsCopiedWithItsRotatedContents()
        Dim service = New ViewDatastoreService()
        Dim view = Models.View.Create()
        view.AddViewParts(ViewParts.ViewPartsTypes.Text, 0, 0, 100, 20, name:="Caption")
        view.ViewParts.Single().ViewContents.Single().Angle = 30
        service.InsertOrUpdateViews({view})
        service.SaveChanges()

        Dim copy = service.CloneView(view)
        service.SaveChanges()
        ' The copy is read back from a fresh context, so the angle of 30 must have been stored
        ' with the copied contents.
        SettingContext.ClearDbContext()
        Assert.NotEqual(view.ID, copy.ID)
        Assert.Equal(30, service.GetView(copy.ID).ViewParts.Single().ViewContents.Single().Angle)
    End Sub

    ''' <summary>
    ''' The audio setting window's edit as the view edit page stores it: a column of the resource and
    ''' a condition on it, in a new Audio part of the saved view.
    ''' </summary>
    <Fact>
    Public Sub AnAudioIsStoredWithTheColumnAndConditionSetForIt()
        Dim stock = SaveResource("Stock", "qty")
        Dim service = New ViewDatastoreService()
        Dim view = Models.View.Create()
        ' The view is saved before the Audio part is added, so the second SaveChanges stores a
        ' part added to an already tracked view.
        service.InsertOrUpdateViews({view})
        service.SaveChanges()
        Dim setting = BindSetting.Create(BindSetting.BindSettingTypes.Audio)
        setting.BindColmun = stock.ColumnDefinitions.Single()
        Dim condition = setting.AddCondition()
        condition.Comparison = ComparisonPredicate.GreaterThan
        condition.ConditionValue = "5"
        view.AddViewParts(ViewParts.ViewPartsTypes.Audio, 0, 0, 0, 0)
        view.ViewParts.Last.Resource = stock
        view.ViewParts.Last.ViewContents.First().BindSettings.Clear()
        view.ViewParts.Last.ViewContents.First().BindSettings.Add(setting)
        service.SaveChanges()
        SettingContext.ClearDbContext()

        Dim stored = service.GetView(view.ID).ViewParts.Single()
        ' Bind settings are loaded onto the part before its contents are evaluated.
        service.LoadBindSettings(stored)
        Dim contents = stored.ViewContents.Single()
        ' The condition is qty > 5: 7 meets it and plays, 3 does not.
        Assert.True(contents.ShouldPlaySound({New Dictionary(Of String, String) From {{"qty", "7"}}}))
        Assert.False(contents.ShouldPlaySound({New Dictionary(Of String, String) From {{"qty", "3"}}}))
    End Sub

    <Fact>
    Public Sub RestoringABackupReplacesTheDatabase()
        SaveResource("Kept")
        Dim backup = Path.Combine(Home, "backup.db")
        ' The backup holds only "Kept"; "Dropped" is saved afterwards.
        File.Copy(ApplicationPathService.GetDatabasePath, backup)
        SaveResource("Dropped")

        SettingContext.ClearDbContext()
        ' The context and pooled connections are released before the database file is replaced
        ' from the backup.
        SQLiteConnection.ClearAllPools()
        Call New ViewDatastoreService().ReplaceContext(backup)
        Assert.Equal({"Kept"}, New ResourceDatastoreService().GetResources().Select(Function(c) c.Title))
    End Sub

    <Fact>
    Public Sub ExportedSettingsAreImportedAsNewItems()
        SaveResource("Sales", "Name")
        Dim view = Models.View.Create()
        view.Title = "Board"
        view.AddViewParts(ViewParts.ViewPartsTypes.Text, 0, 0, 100, 20)
        Call New ViewDatastoreService().InsertOrUpdateViews({view})
        ' The view is saved through the context directly, then the database file is copied to
        ' serve as an export.
        SettingContext.DbContext.SaveChanges()
        SettingContext.ClearDbContext()
        Dim exported = Path.Combine(Home, "export.sdf")
        File.Copy(ApplicationPathService.GetDatabasePath, exported)

        ' ImportItem reads the file into the ImportResources, ImportViews, ImportParts and
        ' ImportAutoViews lists; AddImportItem then adds them to the current database.
        ImportService.ImportItem(exported)
        Assert.Equal("Name", ImportService.ImportResources.Single().ColumnDefinitions.Single().ColumnName)
        Assert.Single(ImportService.ImportViews.Single().ViewParts.Single().ViewContents)
        ImportService.AddImportItem(ImportService.ImportViews, ImportService.ImportResources, ImportService.ImportParts, ImportService.ImportAutoViews)

        SettingContext.ClearDbContext()
        ' Importing into the same database adds new items rather than merging, so the original and
        ' the import give two of each.
        Assert.Equal(2, New ResourceDatastoreService().GetResources().Count(Function(c) c.Title = "Sales"))
        Assert.Equal(2, New ViewDatastoreService().GetViews().Count(Function(c) c.ViewParts.Count = 1))
    End Sub
    <Fact>
    Public Sub AutoViewsKeepTheirViewsInOrderAndAreDeleted()
        Dim view = Models.View.Create()
        view.Title = "Board"
        ' The view is not saved through the view service; it is stored by the SaveChanges call on
        ' the auto view service below.
        Call New ViewDatastoreService().InsertOrUpdateViews({view})
        Dim lobby = AutoView.Create()
        lobby.Title = "Lobby"
        lobby.AddAutoViewConfig(view)
        lobby.AddAutoViewConfig(view)
        Dim service = New AutoViewDatastoreService()
        service.InsertOrUpdateAutoViews({lobby})
        service.SaveChanges()
        SettingContext.ClearDbContext()

        Dim stored = New AutoViewDatastoreService().GetAutoView(lobby.ID)
        ' Adding the same view twice gives two configs with display orders 1 and 2.
        Assert.Equal({1, 2}, stored.AutoViewConfigs.Select(Function(c) c.DisplayOrder).OrderBy(Function(c) c))
        Assert.All(stored.AutoViewConfigs, Sub(c) Assert.Equal("Board", c.View.Title))
        service = New AutoViewDatastoreService()
        service.DeleteAutoViews({stored})
        service.SaveChanges()
        Assert.Empty(service.GetAutoViews())
        ' Deleting the auto view also removes its configs.
        Assert.Empty(SettingContext.DbContext.AutoViewConfigs)
    End Sub

    <Fact>
    Public Sub WebOutputsAreSavedWithTheirAutoViewAndDeleted()
        Dim lobby = AutoView.Create()
        lobby.Title = "Lobby"
        Dim output = AutoOutput.Create()
        output.AutoView = lobby
        Dim service = New AutoOutputDatastoreService()
        ' The new auto view is stored along with the output that refers to it.
        service.InsertOrUpdateAutoViews({output})
        service.SaveChanges()
        SettingContext.ClearDbContext()

        Dim stored = New AutoOutputDatastoreService().GetAutoOutputs().Single()
        Assert.Equal("Lobby", stored.AutoView.Title)
        service = New AutoOutputDatastoreService()
        service.DeleteAutoOutputs({stored})
        service.SaveChanges()
        Assert.Empty(service.GetAutoOutputs())
    End Sub
    <Fact>
    Public Sub TheTrialSampleDataOpensAsTheSettings()
        ' The sample data is read from Contents/Sample under the test output folder, and resource
        ' files are looked for in its Resource subfolder.
        Dim contents = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Contents", "Sample")
        Call New ViewDatastoreService().ReplaceContext(Path.Combine(contents, "SampleData"))

        Dim sample = New ResourceDatastoreService().GetResources().Single()
        Assert.True(File.Exists(Path.Combine(contents, "Resource", sample.FilePath)))
        ' The view part's Resource is expected to be the very instance the resource service
        ' returned.
        Assert.Same(sample, New ViewDatastoreService().GetViews().Single().ViewParts.Single().Resource)
    End Sub
End Class
