' Reads settings entities from a database file into shared lists, and adds given entities to the
' shared settings context. ImportItem copies the file, loads its entities and replaces the four
' shared lists; AddImportItem adds the lists passed in and saves them.
Imports System.Data.Entity
Imports System.IO
Imports Models

Public Class ImportService
    ''' <summary>
    ''' These lists hold the last import; ImportItem replaces them rather than merging into them.
    ''' </summary>
    Public Shared ImportResources As New List(Of Resource)
    Public Shared ImportParts As New List(Of Parts)
    Public Shared ImportViews As New List(Of View)
    Public Shared ImportAutoViews As New List(Of AutoView)

    Public Shared Sub ImportItem(filePath As String)
        Dim importPath As String = ApplicationPathService.GetImportFilePath
        ' The overwrite flag lets a new import replace the previous copy at the import path.
        File.Copy(filePath, importPath, True)

        Using entites = New SettingContext
            entites.Database.Connection.ConnectionString = $"Data Source={importPath}; "
            ' Passing True forces the initializer to run even if it already ran for this context
            ' type.
            entites.Database.Initialize(True)


            Dim resources = entites.Resources.ToList
            ' Loading the related sets puts their rows in the context, so navigation properties on
            ' the listed entities are filled before the context is disposed.
            entites.ColumnDefinitions.Load()
            Dim parts = entites.Parts.ToList
            entites.Contents.Load()
            Dim views = entites.Views.ToList
            entites.ViewParts.Load()
            entites.ViewContents.Load()
            entites.UniqueKeys.Load()
            entites.BindSettings.Load()
            entites.Conditions.Load()
            entites.ViewContentsColumnProperty.Load()
            Dim autoView = entites.AutoViews.ToList
            entites.AutoViewConfigs.Load()

            ImportResources = resources
            ImportParts = parts
            ImportViews = views
            ImportAutoViews = autoView

        End Using

    End Sub

    Public Shared Sub AddImportItem(views As List(Of View), resources As List(Of Resource), parts As List(Of Parts), autoView As List(Of AutoView))

        Using entites = New SettingContext
            SettingContext.DbContext.Resources.AddRange(resources)
            SettingContext.DbContext.Parts.AddRange(parts)
            SettingContext.DbContext.Views.AddRange(views)
            SettingContext.DbContext.AutoViews.AddRange(autoView)

            ' One SaveChanges call writes all four sets together.
            SettingContext.DbContext.SaveChanges()
        End Using

    End Sub

End Class
