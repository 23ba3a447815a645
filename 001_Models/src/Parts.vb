' Keeps a part's contents in one list, where ZIndex sets the drawing order. AddContents and
' AddCopyContents place new contents above all the others. The undo path puts removed contents
' back unchanged. Clone builds a new part holding a copy of each contents.
Imports System.ComponentModel.DataAnnotations

''' <summary>
''' A reusable part: a titled set of contents.
''' </summary>
Public Class Parts
    Inherits EntityBase
    Implements ICloneable

    Public Shared Function Create() As Parts
        Return New Parts With {.Contents = New List(Of Contents)}
    End Function

    Public Property Title As String
    Public Property Memo As String
    Public Property Width As Integer
    Public Property Height As Integer

    <MaxLength>
    Public Property OutlineImage As String
    Public Property Contents As List(Of Contents)

    Public Sub AddContents(contentsType As Contents.ContentsTypes, top As Integer, left As Integer, width As Integer, height As Integer, Optional name As String = Nothing)
        ' Inside this class Contents names the list property, so the type is reached through
        ' Models.Contents.
        Dim c = Models.Contents.Create(contentsType)
        c.Top = top
        c.Left = left
        c.Width = width
        c.Height = height
        c.Name = name
        ' One above the highest ZIndex, so the new contents is drawn on top; with ZIndex 2 and 5
        ' present it gets 6, and in an empty part it gets 1.
        c.ZIndex = If(Me.Contents.Any, Me.Contents.Max(Function(x) x.ZIndex), 0) + 1
        Me.Contents.Add(c)
    End Sub

    ''' <summary>
    ''' Puts back contents taken out by RemoveContents (undo and redo).
    ''' </summary>
    Public Sub AddContents(target As Contents)
        Me.Contents.Add(target)
    End Sub

    ''' <summary>
    ''' Appends a copy of the contents, in front of the others.
    ''' </summary>
    Public Sub AddCopyContents(target As Contents)
        Dim c = target.Clone()
        ' Max throws on an empty list, so this expects the part to hold at least one contents
        ' already.
        c.ZIndex = Me.Contents.Max(Function(x) x.ZIndex) + 1
        Me.Contents.Add(c)
    End Sub

    Public Sub RemoveContents(target As Contents)
        Me.Contents.Remove(target)
    End Sub

    Public Function Clone() As Parts
        ' ID is not copied and stays 0, so the copy is a separate entity from this part under
        ' EntityBase equality.
        Dim newone = Create()
        newone.Title = Me.Title
        newone.Memo = Me.Memo
        newone.Width = Me.Width
        newone.Height = Me.Height
        newone.OutlineImage = Me.OutlineImage
        newone.Contents = Me.Contents.Select(Function(c) c.Clone).ToList
        Return newone
    End Function

    Private Function ICloneableClone() As Object Implements ICloneable.Clone
        Return Me.Clone()
    End Function
End Class
