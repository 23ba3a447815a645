Imports System.Data.Entity
Imports System.Data.SQLite
Imports Models

''' <summary>
''' The settings database: resources, parts, views and auto views. DbContext is the one shared
''' context that the datastore services work through.
''' </summary>
<DbConfigurationType(GetType(SQLiteConfiguration))>
Public Class SettingContext
    Inherits DbContext

    Private Shared _DbContext As SettingContext

    Public Shared ReadOnly Property DbContext As SettingContext
        Get
            If _DbContext Is Nothing Then _DbContext = New SettingContext
            Return _DbContext
        End Get
    End Property

    ''' <summary>
    ''' Drops the shared context with its pending changes; the next read opens a new one.
    ''' </summary>
    Public Shared Sub ClearDbContext()
        If _DbContext IsNot Nothing Then _DbContext.Dispose()
        _DbContext = Nothing
    End Sub

    Public Sub New()
        MyBase.New(New SQLiteConnection($"Data Source={ApplicationPathService.GetDatabasePath}; Foreign Keys=True"), True)
    End Sub

    Public Property Resources As DbSet(Of Resource)
    Public Property ColumnDefinitions As DbSet(Of ColumnDefinition)
    Public Property Parts As DbSet(Of Parts)
    Public Property Contents As DbSet(Of Contents)
    Public Property Views As DbSet(Of View)
    Public Property ViewParts As DbSet(Of ViewParts)
    Public Property ViewContents As DbSet(Of ViewContents)
    Public Property UniqueKeys As DbSet(Of UniqueKey)
    Public Property BindSettings As DbSet(Of BindSetting)
    Public Property Conditions As DbSet(Of Condition)
    Public Property ViewContentsColumnProperty As DbSet(Of ViewContentsColumnProperty)
    Public Property AutoViews As DbSet(Of AutoView)
    Public Property AutoViewConfigs As DbSet(Of AutoViewConfig)
    Public Property AutoOutputs As DbSet(Of AutoOutput)

    Protected Overrides Sub OnModelCreating(modelBuilder As DbModelBuilder)
        ' Required links and cascades as the migrations create them.
        modelBuilder.Entity(Of Resource).HasMany(Function(c) c.ColumnDefinitions).WithRequired().WillCascadeOnDelete(True)
        modelBuilder.Entity(Of View).HasMany(Function(c) c.ViewParts).WithRequired().WillCascadeOnDelete(True)
        modelBuilder.Entity(Of ViewParts).HasMany(Function(c) c.UniqueKey).WithRequired().WillCascadeOnDelete(True)
        modelBuilder.Entity(Of ViewParts).HasMany(Function(c) c.ViewContents).WithRequired().WillCascadeOnDelete(True)
        modelBuilder.Entity(Of ViewContents).HasMany(Function(c) c.BindSettings).WithRequired().WillCascadeOnDelete(True)
        modelBuilder.Entity(Of ViewContents).HasMany(Function(c) c.ViewContentsColumnProperties).WithRequired().WillCascadeOnDelete(True)
        modelBuilder.Entity(Of BindSetting).HasMany(Function(c) c.Conditions).WithRequired().WillCascadeOnDelete(True)
        modelBuilder.Entity(Of Parts).HasMany(Function(c) c.Contents).WithRequired().WillCascadeOnDelete(True)
        modelBuilder.Entity(Of AutoView).HasMany(Function(c) c.AutoViewConfigs).WithRequired().WillCascadeOnDelete(True)
        modelBuilder.Entity(Of AutoViewConfig).HasRequired(Function(c) c.View).WithMany().WillCascadeOnDelete(True)
        modelBuilder.Entity(Of UniqueKey).HasRequired(Function(c) c.ColumnDefinition).WithMany().WillCascadeOnDelete(True)
        modelBuilder.Entity(Of BindSetting).HasOptional(Function(c) c.BindColmun).WithMany().WillCascadeOnDelete(True)
        modelBuilder.Entity(Of ViewContentsColumnProperty).HasOptional(Function(c) c.ColumnDefinition).WithMany().WillCascadeOnDelete(True)
        modelBuilder.Entity(Of AutoOutput).HasOptional(Function(c) c.AutoView).WithMany().WillCascadeOnDelete(True)
    End Sub
End Class

''' <summary>
''' The IB-PUMP log database, read through its connection by IB_PUMPResourceDatastore.
''' </summary>
<DbConfigurationType(GetType(SQLiteConfiguration))>
Public Class LoggingContext
    Inherits DbContext

    Private Shared _DbContext As LoggingContext

    Public Shared ReadOnly Property DbContext As LoggingContext
        Get
            If _DbContext Is Nothing Then _DbContext = New LoggingContext
            Return _DbContext
        End Get
    End Property

    Shared Sub New()
        ' The database belongs to IB-PUMP; it is only read here.
        Database.SetInitializer(Of LoggingContext)(Nothing)
    End Sub

    Public Sub New()
        MyBase.New(New SqlServerCe.SqlCeConnection($"Data Source={ApplicationPathService.GetLoggingDatabasePath}"), True)
    End Sub
End Class

''' <summary>
''' Runs the migrations on the database of the context that is initialized, so that ImportService
''' brings an imported file up to date as well as the program's own database.
''' </summary>
Public Class CustomMigrateDatabaseToLatestVersion
    Inherits MigrateDatabaseToLatestVersion(Of SettingContext, Migrations.Configuration)

    Public Sub New()
        MyBase.New(True)
    End Sub
End Class

''' <summary>
''' Entity Framework on SQLite: the engine that stands where SQL Server Compact stood.
''' </summary>
Public Class SQLiteConfiguration
    Inherits DbConfiguration

    Public Sub New()
        SetProviderFactory("System.Data.SQLite", SQLiteFactory.Instance)
        SetProviderServices("System.Data.SQLite", DirectCast(System.Data.SQLite.EF6.SQLiteProviderFactory.Instance.GetService(GetType(Core.Common.DbProviderServices)), Core.Common.DbProviderServices))
        SetProviderFactoryResolver(New SQLiteFactoryResolver)
    End Sub

    ''' <summary>
    ''' The engine's .NET Standard connection names no factory of its own.
    ''' </summary>
    Private Class SQLiteFactoryResolver
        Implements Infrastructure.IDbProviderFactoryResolver

        Public Function ResolveProviderFactory(connection As Common.DbConnection) As Common.DbProviderFactory Implements Infrastructure.IDbProviderFactoryResolver.ResolveProviderFactory
            Return If(TypeOf connection Is SQLiteConnection, SQLiteFactory.Instance, Common.DbProviderFactories.GetFactory(connection))
        End Function
    End Class
End Class
