' Edits the position, layer and size of one display element by forwarding five integer properties
' straight to its Left, Top, ZIndex, Width and Height. Only the first element of the list passed
' in is edited, and the rest are ignored. Each setter writes through to the element and raises a
' change notice only when the value differs, so rebinding an equal value triggers nothing.
Imports System.Windows

Namespace ViewModels
Public Class PositionSettingWindowViewModel
    Inherits ViewModelBase

    ''' <summary>
    ''' Holds the element being edited; every property below reads and writes this element's
    ''' members, and nothing of its own is stored here.
    ''' </summary>
    Private _TargetViewParts As ViewPartsViewModel

    Public Sub New(settingViewParts As List(Of ViewPartsViewModel))
        MyBase.New()

        ' First() throws on an empty list, so callers must pass at least one element.
        Me.TargetViewParts = settingViewParts.First()
    End Sub
    Private Property TargetViewParts As ViewPartsViewModel
        Get
            Return _TargetViewParts
        End Get
        Set(value As ViewPartsViewModel)
            _TargetViewParts = value
        End Set
    End Property

    Public Property XValue As Integer
        Get
            Return Me.TargetViewParts.Left
        End Get
        Set(value As Integer)
            ' Comparing first avoids a redundant notice; for example, entering 120 over an
            ' existing Left of 120 raises nothing.
            If Me.TargetViewParts.Left <> value Then
                Me.TargetViewParts.Left = value
                RaisePropertyChanged(NameOf(XValue))
            End If
        End Set
    End Property
    Public Property YValue As Integer
        Get
            Return Me.TargetViewParts.Top
        End Get
        Set(value As Integer)
            If Me.TargetViewParts.Top <> value Then
                Me.TargetViewParts.Top = value
                RaisePropertyChanged(NameOf(YValue))
            End If
        End Set
    End Property
    Public Property ZValue As Integer
        Get
            Return Me.TargetViewParts.ZIndex
        End Get
        Set(value As Integer)
            If Me.TargetViewParts.ZIndex <> value Then
                Me.TargetViewParts.ZIndex = value
                RaisePropertyChanged(NameOf(ZValue))
            End If
        End Set
    End Property

    Public Property WidthValue As Integer
        Get
            Return Me.TargetViewParts.Width
        End Get
        Set(value As Integer)
            If Me.TargetViewParts.Width <> value Then
                Me.TargetViewParts.Width = value
                RaisePropertyChanged(NameOf(WidthValue))
            End If
        End Set
    End Property
    Public Property HeightValue As Integer
        Get
            Return Me.TargetViewParts.Height
        End Get
        Set(value As Integer)
            If Me.TargetViewParts.Height <> value Then
                Me.TargetViewParts.Height = value
                RaisePropertyChanged(NameOf(HeightValue))
            End If
        End Set
    End Property

End Class
End Namespace
