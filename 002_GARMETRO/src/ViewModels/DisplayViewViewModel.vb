' Builds the display parts for one configured screen, loads their resource data and keeps the
' bound properties in step with it. Init swaps in a screen and runs RefreshData. RefreshData loads
' every distinct resource, refreshes each part and rebuilds ResourceDatas. The IsInitialize flag
' decides whether that work runs on the calling thread (during Init) or as a chain of background
' tasks (on later refresh commands). IsRefreshData blocks overlapping refreshes and drives the
' refresh command's CanExecute, which AutoDisplayViewModel reads to tell whether this screen is
' still busy.
Imports System.Threading
Imports System.Windows.Threading
Imports FirstFloor.ModernUI.Windows
Imports Livet
Imports Livet.Commands
Imports Models
Imports Usecases

Namespace ViewModels

    Public Class DisplayViewViewModel
        Inherits ViewModelBase(Of View)

        ''' <summary>
        ''' Leaves View and the parts list unset; the Nothing checks in the getters below cover this
        ''' state.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Init runs before IsAutoView is set, so the first load still runs with the flag False.
        ''' The flag only matters for later background refreshes, where heavy parts get longer
        ''' pauses.
        ''' </summary>
        Public Sub New(view As View)
            Init(view)
            IsAutoView = True
        End Sub

        Public Overrides Sub OnNavigatedTo(e As FirstFloor.ModernUI.Windows.Navigation.NavigationEventArgs)
            MyBase.OnNavigatedTo(e)
            ' Reloads the screen from the base class's Parameter on every navigation and marks it
            ' as not cycled.
            Init(Parameter)
            IsAutoView = False
        End Sub

        Private Sub Init(targetView As View)
            ' IsInitialize stays False while RefreshData runs, so the load takes the synchronous
            ' branch and the parts are ready when Init returns. Clearing _ViewPartsList makes the
            ' list rebuild from the new screen instead of keeping the old one's parts.
            IsInitialize = False
            _ViewPartsList = Nothing
            Me.View = targetView
            RefreshData()
            IsInitialize = True
        End Sub

        Public Overrides Sub OnNavigatedFrom(e As FirstFloor.ModernUI.Windows.Navigation.NavigationEventArgs)
            MyBase.OnNavigatedFrom(e)
            DeviceFilter.ReleaseDevices()
            VideoFilter.ReleaseVideos()

        End Sub

        Public Property IsInitialize As Boolean = False
        Public Property IsAutoView As Boolean = False

        Public Property View As View
            Get
                Return _View
            End Get
            Private Set(value As View)
                ' Title, Memo, Width and Height read through View, so their change notices are
                ' raised together with View's.
                _View = value
                RaisePropertyChanged("View")
                RaisePropertyChanged("Title")
                RaisePropertyChanged("Memo")
                RaisePropertyChanged("Width")
                RaisePropertyChanged("Height")
            End Set
        End Property

        Private _View As Models.View

        Public ReadOnly Property Title As String
            Get
                If IsNothing(View) Then
                    Return Nothing
                End If
                Return View.Title
            End Get
        End Property

        Public ReadOnly Property Memo As String
            Get
                If IsNothing(View) Then
                    Return Nothing
                End If
                Return View.Memo
            End Get
        End Property

        Public ReadOnly Property Width As Integer
            Get
                If IsNothing(View) Then
                    ' Nothing converts to 0 for an Integer, so a missing screen reports 0 here and
                    ' in Height.
                    Return Nothing
                End If

                Return View.Width
            End Get
        End Property

        Public ReadOnly Property Height As Integer
            Get

                If IsNothing(View) Then
                    Return Nothing
                End If
                Return View.Height
            End Get
        End Property

        Public ReadOnly Property ViewPartsList As List(Of DisplayPartsViewModel)
            Get
                If IsNothing(View) Then
                    Return Nothing
                End If
                If IsNothing(_ViewPartsList) Then
                    ' Built once per screen and cached until Init clears it. Ordering on a Boolean
                    ' puts parts whose IsHeavyDisplayParts is False first, so light parts are
                    ' refreshed before heavy ones. Parts with the same flag keep their configured
                    ' order because LINQ ordering is stable.
                    _ViewPartsList = (From c In View.ViewParts
                                      Select part = DisplayPartsModelFactory.Create(c)
                                      Order By part.IsHeavyDisplayParts).ToList()
                End If
                Return _ViewPartsList
            End Get
        End Property

        Private _ViewPartsList As List(Of DisplayPartsViewModel)

        Public Property ResourceDatas As List(Of ResourceDataViewModel)
            Get
                Return _ResourceDatas
            End Get
            Set(value As List(Of ResourceDataViewModel))
                _ResourceDatas = value
                ' Each replacement selects the first item, or Nothing for an empty list, before
                ' the new list is announced.
                SelectedResourceData = value.FirstOrDefault
                RaisePropertyChanged("ResourceDatas")
            End Set
        End Property

        Private _ResourceDatas As List(Of ResourceDataViewModel)


        Public Property SelectedResourceData As ResourceDataViewModel
            Get
                Return _SelectedResourceData
            End Get
            Set(value As ResourceDataViewModel)
                _SelectedResourceData = value
                RaisePropertyChanged("SelectedResourceData")
            End Set
        End Property

        Private _SelectedResourceData As ResourceDataViewModel

        Public Sub SetResourceDatas()
            ' Gives one entry per resource even if several parts share it; Distinct compares with
            ' the resource type's default equality.
            ResourceDatas = (From c In ViewPartsList
                             Where Not IsNothing(c.Resource)
                             Select c.Resource).Distinct().Select(Function(c) New ResourceDataViewModel(c)).ToList()
        End Sub

        Public ReadOnly Property UpdateViewCommand As ListenerCommand(Of Integer)
            Get
                If _UpdateViewCommand Is Nothing Then
                    _UpdateViewCommand = New ListenerCommand(Of Integer)(AddressOf UpdateView)
                End If
                Return _UpdateViewCommand
            End Get
        End Property

        Private _UpdateViewCommand As ListenerCommand(Of Integer)

        Private Sub UpdateView(viewId As Integer)
            ' Fetches the screen by ID with True as the second argument, then rebuilds parts and
            ' data through Init.
            Dim targetView As View = Services.ViewDatastoreService.GetView(viewId, True)
            Init(targetView)
        End Sub


        Public ReadOnly Property RefreshDataCommand As ViewModelCommand
            Get
                If _RefreshDataCommand Is Nothing Then
                    _RefreshDataCommand = New ViewModelCommand(AddressOf RefreshData, AddressOf CanRefreshData)
                End If
                Return _RefreshDataCommand
            End Get
        End Property

        Private _RefreshDataCommand As ViewModelCommand

        Private Function CanRefreshData() As Boolean
            ' False while a refresh runs; AutoDisplayViewModel checks this through CanExecute
            ' before moving on.
            Return Not IsRefreshData
        End Function

        Public Property IsRefreshData As Boolean
            Get
                Return _IsRefreshData
            End Get
            Set(value As Boolean)
                _IsRefreshData = value
                RaisePropertyChanged("IsRefreshData")
                ' Makes bound controls re-query CanRefreshData each time the flag changes.
                RefreshDataCommand.RaiseCanExecuteChanged()
            End Set
        End Property

        Private _IsRefreshData As Boolean

        Private Sub RefreshData()
            ' Re-entry guard: a refresh command made while a refresh is running returns at once;
            ' a call from Init still loads the new screen.
            If IsRefreshData AndAlso IsInitialize Then
                Return
            End If
            IsRefreshData = True

            Dim resourceAction = Sub()
                                     For Each resource In (From c In View.ViewParts
                                                           Where Not IsNothing(c.Resource)
                                                           Select r = c.Resource).Distinct()
                                         Services.ResourceDataDatastoreService.GetResources(resource, True)
                                     Next
                                 End Sub

            If IsInitialize Then
                ' Background chain: load resources, rebuild ResourceDatas, refresh parts one by
                ' one, then clear the flag. ContinueWith without options runs each step even when
                ' the one before it faulted, so the flag is still cleared after a failed step.
                Task.Factory.StartNew(resourceAction) _
                    .ContinueWith(Sub()
                                      SetResourceDatas()
                                  End Sub) _
                 .ContinueWith(Sub()
                                   For Each viewParts In ViewPartsList
                                       viewParts.RefreshResource()
                                       ' Pause after each part: 50 ms for a light part, 500 ms (50
                                       ' + 450) for a heavy part on a cycled screen, 300 ms (50 +
                                       ' 250) for a heavy part otherwise.
                                       Dim time = 50
                                       If IsAutoView AndAlso viewParts.IsHeavyDisplayParts Then
                                           time += 450

                                       End If
                                       If Not IsAutoView AndAlso viewParts.IsHeavyDisplayParts Then
                                           time += 250

                                       End If
                                       Thread.Sleep(time)
                                   Next
                               End Sub) _
                .ContinueWith(Sub()
                                  ' Lets the UI dispatcher work through pending items before the
                                  ' guard is released.
                                  DispatcherHelper.UIDispatcher.DoEvents()
                                  Me.IsRefreshData = False
                              End Sub)
            Else
                ' Synchronous branch taken from Init: resources load and parts refresh on the
                ' calling thread, then ViewPartsList is announced so the new parts bind. Only
                ' ResourceDatas is rebuilt in the background.
                resourceAction.Invoke()

                For Each viewParts In ViewPartsList
                    viewParts.RefreshResource()

                Next
                RaisePropertyChanged("ViewPartsList")
                Task.Factory.StartNew(Sub()
                                          Me.SetResourceDatas()

                                      End Sub)
                DispatcherHelper.UIDispatcher.DoEvents()
                IsRefreshData = False
            End If
        End Sub

    End Class
End Namespace
