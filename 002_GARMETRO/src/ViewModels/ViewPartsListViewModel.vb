' Builds the property-grid view model for a part that repeats one layout as a list, adding a sort
' column and an order flag on top of the base part's editable properties. Both setters follow the
' base pattern: register an undo operation holding the old and new model values, write the model,
' invoke the shared PropertyChangeAction, then raise the change notification. The preview element
' is an ItemsControl whose horizontal WrapPanel holds SampleDataCount copies of the base part's
' element. The whole list rotates as one, bound to Angle.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports GARMETRO.Attribute
Imports GARMETRO.Models
Imports GARMETRO.Services
Imports PropertyGrid = Xceed.Wpf.Toolkit.PropertyGrid

Namespace ViewModels
    ''' <summary>
    ''' ビューパーツリストViewModel
    ''' </summary>
    Public Class ViewPartsListViewModel
        Inherits ViewPartsViewModel

        ''' <summary>
        ''' サンプルデータ数
        ''' </summary>
        Private ReadOnly  SampleDataCount As Integer = 5

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <param name="viewParts"></param>
        ''' <param name="propertyChangeAction"></param>
        Public Sub New(viewParts As Models.ViewParts, propertyChangeAction As Action)
            MyBase.New(viewParts, propertyChangeAction)
        End Sub

#Region "プロパティ"

        ''' <summary>
        ''' ソート列
        ''' </summary>
        ''' <returns></returns>
        <LocalizedDisplayName("Sort")>
        <PropertyGrid.Attributes.PropertyOrder(10)>
        Public Property Sort() As Models.ColumnDefinition
            Get
                ' With no resource chosen there are no columns to match, so no sort column is
                ' shown.
                If IsNothing(SelectedResource) Then
                    Return Nothing
                Else
                    ' An empty column list also yields Nothing instead of searching.
                    If (SelectedResource.ColumnDefinitions.Any = False) Then
                        Return Nothing
                    End If

                    ' The model stores only the column name, so the getter maps it back to the
                    ' resource's column object. For example, a stored "Qty" with columns Name and
                    ' Qty returns the Qty column. A stored name missing from the current resource
                    ' returns Nothing.
                    Return SelectedResource.ColumnDefinitions.FirstOrDefault(Function(c) c.ColumnName = ViewParts.Sort)
                End If

            End Get
            Set
                ' Clearing the selection in the grid passes Nothing, which is stored as
                ' String.Empty, not as a null name.
                Dim value2 = String.Empty

                If (IsNothing(value) = False) Then
                    value2 = value.ColumnName
                End If

                ' ViewParts.Sort is read here as the operation's old value, before the assignment
                ' below replaces it. The callback supplied only raises the Sort notification.
                Services.UndoRedoService.AddOperation(New Operation(Of String) _
                                             (ViewParts, "Sort", ViewParts.Sort, value2,
                                             Sub()
                                                 RaisePropertyChanged("Sort")
                                             End Sub), False)
                ViewParts.Sort = value2

                ' Invoked after the model write, so whatever the action reacts to sees the new
                ' sort name.
                PropertyChangeAction.Invoke()

                RaisePropertyChanged("Sort")
            End Set
        End Property

        ''' <summary>
        ''' ソート順序
        ''' </summary>
        ''' <returns></returns>
        <LocalizedDisplayName("Order")>
        <PropertyGrid.Attributes.PropertyOrder(11)>
        Public Property Order() As Boolean
            Get
                Return ViewParts.Order
            End Get
            Set
                ' Same order as Sort: the old Order value is captured in the operation before the
                ' model is overwritten.
                Services.UndoRedoService.AddOperation(New Operation(Of Boolean) _
                                             (ViewParts, "Order", ViewParts.Order, Value,
                                             Sub()
                                                 RaisePropertyChanged("Order")
                                             End Sub), False)
                ViewParts.Order = Value
                PropertyChangeAction.Invoke()

                RaisePropertyChanged("Order")
            End Set
        End Property

#End Region

#Region "Private Method"

        ''' <summary>
        ''' パーツのインスタンス生成
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>
        ''' Widthラップさせるため、雰囲気だけのパーツを用意する
        ''' </remarks>
        Public Overrides Function CreateFrameworkElement() As FrameworkElement
            ' The samples are laid out left to right and wrap when the row runs out of width,
            ' giving a list preview from one part's layout.
            Dim ret = New ItemsControl
            Dim panel = New FrameworkElementFactory(GetType(WrapPanel))

            'Orientation
            panel.SetValue(WrapPanel.OrientationProperty, Orientation.Horizontal)
            ret.ItemsPanel = New ItemsPanelTemplate With {.VisualTree = panel}

            'サンプルデータ出力
            For i As Integer = 0 To SampleDataCount - 1
                ' The cast relies on the base CreateFrameworkElement returning a Viewbox whose
                ' child is the part's Canvas. Each call builds new content elements from the
                ' cached ViewContents.
                Dim item = CType(MyBase.CreateFrameworkElement(), Viewbox)
                ' Stretch.None keeps each sample at the Canvas's original size instead of scaling
                ' it to fill its wrap slot.
                item.Stretch = System.Windows.Media.Stretch.None
                item.Margin = New Thickness(1)
                ' Each base element carries its own rotation bound to Angle. Clearing it here
                ' stops every sample from turning about its own centre, because the whole list is
                ' rotated once below.
                CType(item.Child, FrameworkElement).RenderTransform = Nothing
                ret.Items.Add(item)
            Next
            ' Rotating about the centre (0.5, 0.5) matches the origin the base part uses for a
            ' single element.
            ret.RenderTransform = New System.Windows.Media.RotateTransform
            ret.RenderTransformOrigin = New Point(0.5, 0.5)
            ' The Binding has no Source, so Angle is resolved against the ItemsControl's
            ' DataContext once it is placed.
            BindingOperations.SetBinding(CType(ret.RenderTransform, DependencyObject), System.Windows.Media.RotateTransform.AngleProperty,
                                         New Binding("Angle"))

            Return ret
        End Function


#End Region

    End Class
End Namespace
