' Shows one tile per data row of the part's resource, laid out in a horizontally wrapping list.
' RefreshResource fetches the rows and keeps those that match the unique-key filter. It optionally
' sorts them, grows or shrinks the tile list to the row count, then pushes each row into its
' tile's contents. CreateFrameworkElement lazily builds the single ItemsControl that receives the
' tiles, and RefreshResource calls it first when that control is missing. Items and the
' ItemsControl's children are kept in step by index.
Imports System.Data
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Threading
Imports Livet

Namespace ViewModels

Public Class DisplayPartsListViewModel
    Inherits DisplayPartsViewModel


    Sub New(viewParts As Models.ViewParts)
        MyBase.New(viewParts)
        Me.Items = New List(Of DisplayPartsViewModel)
    End Sub

    Public Overrides Sub RefreshResource()
        If IsNothing(Me.ItemsControl) Then
            DispatcherHelper.UIDispatcher.Invoke(
                 Sub()
                     Me.CreateFrameworkElement()
                 End Sub)
        End If

        Dim datas = Services.ResourceDataDatastoreService.GetResources(ViewParts.Resource, False)
        Dim resourceList As New List(Of Dictionary(Of String, String))
        ' A row is kept only when every unique key column exists in it and that key's configured
        ' value is empty or equals the row's value. With keys Shop="A" and Area="", a row with
        ' Shop A and any Area passes. When there are no key columns, every row is used.
        If Not IsNothing(Me.Resource) AndAlso Me.Resource.ColumnDefinitions.Any(Function(c) c.Key) Then
            For Each v In datas
                Dim item = v
                Dim value As String = String.Empty
                If ViewParts.UniqueKey.All(
                        Function(c)
                            Return item.TryGetValue(c.ColumnDefinition.ColumnName, value) AndAlso (String.IsNullOrEmpty(c.Value) OrElse c.Value = value)
                        End Function) Then
                    resourceList.Add(item)
                End If
            Next
        Else
            resourceList = datas.ToList()
        End If

        If Not IsNothing(resourceList) AndAlso resourceList.Any Then
            Dim dtv As DataView
            If Not String.IsNullOrEmpty(ViewParts.Sort) AndAlso resourceList.Any Then
                Dim val As String
                ' Sorting applies only when the first row has the sort column; Order True gives
                ' ascending and False descending.
                If resourceList.First.TryGetValue(ViewParts.Sort, val) Then
                    dtv = resourceList.ToDataTable({ViewParts.Sort}, Nothing, "").DefaultView
                    Dim order As String = If(ViewParts.Order, "ASC", "DESC")
                    dtv.Sort = ViewParts.Sort & " " & order
                Else
                    dtv = resourceList.ToDataTable(Nothing, Nothing, "").DefaultView
                End If
            Else
                dtv = resourceList.ToDataTable(Nothing, Nothing, "").DefaultView
            End If

            If Not dtv.Count = Me.Items.Count Then
                If dtv.Count > Me.Items.Count Then
                    ' Tiles are matched to rows by position. With 5 rows and 3 tiles, indexes 3
                    ' and 4 get new tiles. Each new tile is a Viewbox whose child rotation is
                    ' cleared, so only the list as a whole is rotated.
                    For index As Integer = Me.Items.Count To dtv.Count - 1
                        Dim item As New DisplayPartsViewModel(Me.ViewParts)
                        Me.Items.Add(item)
                        DispatcherHelper.UIDispatcher.Invoke(
                            Sub()
                                Dim viewbox = DirectCast(item.CreateFrameworkElement, Viewbox)
                                viewbox.Stretch = Stretch.None
                                viewbox.Margin = New Thickness(1)
                                DirectCast(viewbox.Child, FrameworkElement).RenderTransform = Nothing

                                Me.ItemsControl.Items.Add(viewbox)
                            End Sub)
                    Next
                Else
                    ' Removing from the end downward keeps the remaining indexes valid; with 2
                    ' rows and 5 tiles, indexes 4, 3 and 2 are removed from both lists.
                    For index As Integer = Me.Items.Count - 1 To dtv.Count Step -1
                        Me.Items.RemoveAt(index)
                        DispatcherHelper.UIDispatcher.Invoke(
                        Sub()
                            Me.ItemsControl.Items.RemoveAt(index)
                        End Sub)
                    Next
                End If
            End If

            ' After reconciliation both sides have the same count, so Zip pairs every row with one
            ' tile. Binding is queued at background priority, so it can finish after this method
            ' returns.
            For Each set1 In dtv.ToTable.AsEnumerable.Zip(Me.Items,
                Function(row, item)
                    Return New With {.Row = row, .Item = item}
                End Function)
                DispatcherHelper.UIDispatcher.BeginInvoke(
                Sub()
                    For Each content As DisplayContentsViewModelBase In set1.Item.ViewContents
                        content.SetBindData(set1.Row.ToDictionary())
                        content.SetBindDatas(resourceList)
                    Next
                End Sub, DispatcherPriority.Background)
            Next
        Else
            DispatcherHelper.UIDispatcher.Invoke(
            Sub()
                Me.Items.Clear()
                Me.ItemsControl.Items.Clear()
            End Sub)
        End If

    End Sub


    Private Property Items As List(Of DisplayPartsViewModel)
    Private Property ItemsControl As ItemsControl

    ''' <summary>
    ''' Built once, with the angle read at that time; later calls return the same control, first
    ''' detaching it from a parent Border so the caller can host it elsewhere.
    ''' </summary>
    Public Overrides Function CreateFrameworkElement() As FrameworkElement
        If IsNothing(Me.ItemsControl) Then

            Me.ItemsControl = New ItemsControl()

            Dim fact As New FrameworkElementFactory(GetType(WrapPanel))
            fact.SetValue(WrapPanel.OrientationProperty, Orientation.Horizontal)
            Me.ItemsControl.ItemsPanel = New ItemsPanelTemplate With {
                .VisualTree = fact
            }

            Dim transform = New RotateTransform() With {
                .Angle = Me.Angle
            }
            Me.ItemsControl.RenderTransformOrigin = New System.Windows.Point(0.5, 0.5)
            Me.ItemsControl.RenderTransform = transform
        End If

        If Not IsNothing(ItemsControl.Parent) Then
            DirectCast(ItemsControl.Parent, Border).Child = Nothing
        End If
        Return Me.ItemsControl
    End Function

End Class


End Namespace
