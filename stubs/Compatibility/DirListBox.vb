' Stand-in for DirListBox and DriveListBox of Microsoft.VisualBasic.Compatibility.VB6:
' a list of the sub-directories of Path, and a list of the drives.
Imports System.IO

Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public Class DirListBox
        Inherits ListBox

        Private m_Path As String
        Private m_Dirs As String() = {}

        Public Sub New()
            Path = Directory.GetCurrentDirectory()
        End Sub

        ' Setting Path ("..": its parent) lists its sub-directories with their full paths. Where
        ' "/" is the root, a Path of drive c: (as DriveListBox shows "/") and "\" name its folders.
        Public Property Path() As String
            Get
                Return m_Path
            End Get
            Set(ByVal value As String)
                If value = ".." Then
                    Dim i As Integer = m_Path.TrimEnd("\"c, "/"c).LastIndexOfAny({"\"c, "/"c})
                    If i < 0 Then Exit Property
                    ' the root keeps its separator: "C:\", "/"
                    If i = 0 OrElse m_Path(i - 1) = ":"c Then i += 1
                    value = m_Path.Substring(0, i)
                End If
                Dim FsPath As String = value
                If IO.Path.DirectorySeparatorChar = "/"c Then
                    If FsPath Like "[Cc]:*" Then FsPath = FsPath.Substring(2)
                    FsPath = FsPath.Replace("\"c, "/"c)
                    If FsPath = "" Then FsPath = "/"
                End If
                Dim Names As String() = Directory.GetDirectories(FsPath)
                For i As Integer = 0 To Names.Length - 1
                    Names(i) = IO.Path.GetFileName(Names(i))
                Next
                Array.Sort(Names, StringComparer.OrdinalIgnoreCase)
                m_Path = value
                Items.Clear()
                Items.AddRange(Names)
                m_Dirs = New String(Names.Length - 1) {}
                For i As Integer = 0 To Names.Length - 1
                    m_Dirs(i) = IO.Path.Combine(FsPath, Names(i))
                Next
            End Set
        End Property

        Public ReadOnly Property DirListCount() As Integer
            Get
                Return m_Dirs.Length
            End Get
        End Property

        ' full path of sub-directory Index (-1: Path itself)
        Public ReadOnly Property DirList(ByVal Index As Integer) As String
            Get
                If Index = -1 Then Return m_Path
                Return m_Dirs(Index)
            End Get
        End Property

    End Class

    Public Class DriveListBox
        Inherits ComboBox

        ' VB6 entries: "c: [label]"; the root of a drive-less system counts as c:.
        Public Sub New()
            For Each d As DriveInfo In DriveInfo.GetDrives()
                Dim Letter As String
                If d.Name Like "[A-Za-z]:*" Then
                    Letter = LCase(Strings.Left(d.Name, 2))
                ElseIf d.Name = "/" Then
                    Letter = "c:"
                Else
                    Continue For
                End If
                Dim Label As String = ""
                Try
                    If d.IsReady Then Label = d.VolumeLabel
                Catch
                End Try
                Items.Add(Letter & If(Label <> "", " [" & Label & "]", ""))
            Next
        End Sub

    End Class

End Namespace
