' Stand-in for the DifferenceEngine line-diff library, which no registry here serves. It holds only
' the members InteropCopyThings calls, and diffs two text files line by line through a longest
' common subsequence of equal lines.
Imports System.IO

Public Enum DiffEngineLevel
    Medium
End Enum

Public Enum DiffResultSpanStatus
    NoChange
    Replace
    DeleteSource
    AddDestination
End Enum

''' <summary>
''' One line of a DiffList_TextFile.
''' </summary>
Public Class TextLine
    Public ReadOnly Property Line As String

    Public Sub New(ByVal line As String)
        Me.Line = line
    End Sub
End Class

''' <summary>
''' The lines of a text file.
''' </summary>
Public Class DiffList_TextFile
    Private ReadOnly m_lines As New List(Of TextLine)

    Public Sub New(ByVal fileName As String)
        For Each line As String In File.ReadAllLines(fileName)
            m_lines.Add(New TextLine(line))
        Next
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return m_lines.Count
        End Get
    End Property

    Public Function GetByIndex(ByVal index As Integer) As TextLine
        Return m_lines(index)
    End Function
End Class

''' <summary>
''' A run of Length lines. NoChange and Replace pair source and destination lines one to one;
''' DeleteSource holds lines only the source has, AddDestination lines only the destination has.
''' </summary>
Public Class DiffResultSpan
    Public ReadOnly Property Status As DiffResultSpanStatus
    Public ReadOnly Property SourceIndex As Integer
    Public ReadOnly Property DestIndex As Integer
    Public ReadOnly Property Length As Integer

    Public Sub New(ByVal status As DiffResultSpanStatus, ByVal sourceIndex As Integer, ByVal destIndex As Integer, ByVal length As Integer)
        Me.Status = status
        Me.SourceIndex = sourceIndex
        Me.DestIndex = destIndex
        Me.Length = length
    End Sub
End Class

Public Class DiffEngine
    Private m_report As New ArrayList

    ''' <summary>
    ''' Compares the two lists and returns the seconds it took; DiffReport then holds the spans.
    ''' </summary>
    Public Function ProcessDiff(ByVal source As DiffList_TextFile, ByVal destination As DiffList_TextFile, ByVal level As DiffEngineLevel) As Double
        Dim watch As Stopwatch = Stopwatch.StartNew()
        Dim n As Integer = source.Count
        Dim m As Integer = destination.Count

        Dim same = Function(i As Integer, j As Integer) i < n AndAlso j < m AndAlso source.GetByIndex(i).Line = destination.GetByIndex(j).Line

        ' common(i, j) is the length of the longest common subsequence of source(i..) and destination(j..).
        Dim common(n, m) As Integer
        For i As Integer = n - 1 To 0 Step -1
            For j As Integer = m - 1 To 0 Step -1
                common(i, j) = If(same(i, j), common(i + 1, j + 1) + 1, Math.Max(common(i + 1, j), common(i, j + 1)))
            Next
        Next

        m_report = New ArrayList
        Dim s As Integer = 0
        Dim d As Integer = 0
        While s < n OrElse d < m
            Dim startSource As Integer = s
            Dim startDest As Integer = d
            If same(s, d) Then
                While same(s, d)
                    s += 1
                    d += 1
                End While
                m_report.Add(New DiffResultSpan(DiffResultSpanStatus.NoChange, startSource, startDest, s - startSource))
            Else
                ' Walk the lines outside the common subsequence up to the next match.
                While (s < n OrElse d < m) AndAlso Not same(s, d)
                    If d >= m OrElse (s < n AndAlso common(s + 1, d) >= common(s, d + 1)) Then
                        s += 1
                    Else
                        d += 1
                    End If
                End While
                AddGap(startSource, s - startSource, startDest, d - startDest)
            End If
        End While

        Return watch.Elapsed.TotalSeconds
    End Function

    ''' <summary>
    ''' Lines removed and others standing in their place: the paired part is a Replace, the rest a
    ''' DeleteSource or an AddDestination.
    ''' </summary>
    Private Sub AddGap(ByVal sourceIndex As Integer, ByVal sourceLength As Integer, ByVal destIndex As Integer, ByVal destLength As Integer)
        Dim paired As Integer = Math.Min(sourceLength, destLength)
        If paired > 0 Then m_report.Add(New DiffResultSpan(DiffResultSpanStatus.Replace, sourceIndex, destIndex, paired))
        If sourceLength > paired Then m_report.Add(New DiffResultSpan(DiffResultSpanStatus.DeleteSource, sourceIndex + paired, destIndex + paired, sourceLength - paired))
        If destLength > paired Then m_report.Add(New DiffResultSpan(DiffResultSpanStatus.AddDestination, sourceIndex + paired, destIndex + paired, destLength - paired))
    End Sub

    Public Function DiffReport() As ArrayList
        Return m_report
    End Function

End Class
