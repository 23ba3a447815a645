' Describes a screen layout of a given size made of positioned view parts. The generating add
' methods assign a fresh ID and stack each new part above the rest by ZIndex, and Clone rebuilds
' the layout with each part cloned.
Imports System.ComponentModel.DataAnnotations

Public Class View
    Inherits EntityBase
    Implements ICloneable

    Public Shared Function Create() As View
        Return New View With {.ViewParts = New List(Of ViewParts)}
    End Function

    Public Property Title As String
    Public Property Memo As String
    Public Property Width As Integer
    Public Property Height As Integer

    <MaxLength>
    Public Property OutlineImage As String
    Public Property ViewParts As List(Of ViewParts)

    Public ReadOnly Property TitleFileName As String
        Get
            Dim c = Me.Title
            ' Removes every character the file system rejects in file names, so a title such as
            ' Q1/Q2 becomes Q1Q2.
            For Each m In System.IO.Path.GetInvalidFileNameChars
                c = c.Replace(m, String.Empty)
            Next
            Return c
        End Get
    End Property

    Public Sub AddViewParts(viewPartsTypes As ViewParts.ViewPartsTypes, top As Integer, left As Integer, width As Integer, height As Integer, Optional parts As Parts = Nothing, Optional name As String = Nothing)
        Dim vp = Models.ViewParts.Create(viewPartsTypes, top, left, width, height, parts, name)
        vp.ID = GetNewId(Me.ViewParts)
        ' Places the new part on top: with existing ZIndex values 1 and 3 it gets 4, and the first
        ' part in an empty view gets 1.
        vp.ZIndex = If(Not Me.ViewParts.Any, 0, Me.ViewParts.Max(Function(c) c.ZIndex)) + 1
        Me.ViewParts.Add(vp)
    End Sub

    ''' <summary>
    ''' Adds the part as given, keeping its own ID and ZIndex.
    ''' </summary>
    Public Sub AddViewParts(ByRef vp As ViewParts)
        Me.ViewParts.Add(vp)
    End Sub

    Public Sub AddCopyViewParts(ByRef vp As ViewParts)
        Dim newVp = vp.Clone
        newVp.ID = GetNewId(Me.ViewParts)
        newVp.ZIndex = If(Not Me.ViewParts.Any, 0, Me.ViewParts.Max(Function(c) c.ZIndex)) + 1
        ' The copy is moved to the top-left corner regardless of where the source sat.
        newVp.Left = 0
        newVp.Top = 0
        Me.ViewParts.Add(newVp)
    End Sub

    Public Sub RemoveViewParts(target As ViewParts)
        Me.ViewParts.Remove(target)
    End Sub

    Public Function Clone() As View
        Dim newone = Create()

        newone.Title = Me.Title
        newone.Memo = Me.Memo
        newone.Width = Me.Width
        newone.Height = Me.Height
        newone.OutlineImage = Me.OutlineImage
        newone.ViewParts = Me.ViewParts.Select(Function(parts) parts.Clone).ToList

        Return newone
    End Function

    Private Function ICloneableClone() As Object Implements ICloneable.Clone
        Return Me.Clone()
    End Function
End Class
