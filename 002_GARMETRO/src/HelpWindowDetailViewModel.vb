' Describes one help file by path, file name and title, and derives up to three numeric ordering
' keys from the dash-separated parts of its title.
Imports System.IO

Public Class HelpWindowDetailViewModel
    Inherits ViewModelBase


    ''' <summary>
    ''' The title is cut at its first "." and split on "-". Numeric segments keep their value and
    ''' other segments become 999. For example, "01-03-Intro.htm" gives Index1=1, Index2=3 and
    ''' Index3=999.
    ''' </summary>
    Public Sub New(HelpFilePath As String)
        Me._Path = HelpFilePath
        Me._FileName = System.IO.Path.GetFileName(Me._Path)
        Me._Title = System.IO.Path.GetFileNameWithoutExtension(Me._Path)
        _Index = New Dictionary(Of Integer, Integer)
        Dim s = Me._Title.Split(New Char() {"."})(0).Split(New Char() {"-"})
        For i As Integer = 0 To s.Length - 1
            If IsNumeric(s(i)) Then
                _Index.Add(i, CInt(s(i)))
            Else
                _Index.Add(i, 999)
            End If
        Next
    End Sub
    Private Dim _Path As String
    Public ReadOnly Property Path As String
        Get
            Return Me._Path
        End Get
    End Property

    Private Dim _FileName As String
    Public ReadOnly Property FileName As String
        Get
            Return Me._FileName
        End Get
    End Property

    Private Dim _Title As String
    Public ReadOnly Property Title As String
        Get
            Return Me._Title
        End Get
    End Property
    Private Dim _Index As Dictionary(Of Integer, Integer)

    Public ReadOnly Property Index1 As Integer
        Get
            ' A position the title never reached reads as 0, so "02.htm" gives Index2=0 and
            ' Index3=0, while a text segment at that position gives 999.
            If _Index.ContainsKey(0) Then Return _Index(0) Else Return 0
        End Get
    End Property

    Public ReadOnly Property Index2 As Integer
        Get
            If _Index.ContainsKey(1) Then Return _Index(1) Else Return 0
        End Get
    End Property

    Public ReadOnly Property Index3 As Integer
        Get
            If _Index.ContainsKey(2) Then Return _Index(2) Else Return 0
        End Get
    End Property

End Class
