''' <summary>
''' Writes Spot files in the layout the control reads: a header, then one record a subtitle, written
''' with FilePut of the control's own header and record structures.
''' </summary>
Friend Module SpotFiles

    ''' <summary>
    ''' One subtitle: cues as eight digits, text with CRLF line breaks.
    ''' </summary>
    Friend Class Entry
        Public InCue As String
        Public OutCue As String
        Public Text As String
        Public Align As Integer = 1
        Public Italics As Integer
        Public Outline As Integer = &H80
        Public Row As Integer = 10
        Public Colour As Double
        Public Comments As String = ""

        Public Sub New(ByVal inCue As String, ByVal outCue As String, ByVal text As String)
            Me.InCue = inCue
            Me.OutCue = outCue
            Me.Text = text
        End Sub
    End Class

    ''' <summary>
    ''' Writes a .sptx (version 7, UTF-16 text) or, with charset given, an .spt whose text is stored
    ''' in that charset's code page. count, when given, replaces the real subtitle count in the header.
    ''' </summary>
    Friend Function Write(ByVal fileName As String, ByVal entries As Entry(), Optional ByVal codePage As Integer = -1, Optional ByVal charset As Integer = 0, Optional ByVal count As Integer = -1, Optional ByVal frameRate As Integer = 25, Optional ByVal dropFrame As Boolean = False, Optional ByVal version As Integer = 7) As String
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), fileName)
        IO.File.Delete(path)
        Dim h As New InteropTest.files.SPOTFILEHEADER With {.VersionNumber = version, .FileCharSet = charset, .FrameRate = frameRate, .DropFrame = dropFrame,
                                  .TotalSubtitles = If(count < 0, entries.Length, count), .Reserved = ""}
        h.HeaderLen = Len(h)
        Dim f As Integer = FreeFile()
        FileOpen(f, path, OpenMode.Binary)
        FilePut(f, h)
        For Each e As Entry In entries
            If codePage < 0 Then
                Dim r As New InteropTest.files.SPOTXSUBTITLE With {.InCue = e.InCue, .OutCue = e.OutCue, .Align = e.Align, .Italics = e.Italics, .Outline = e.Outline, .Row = e.Row, .Colour = e.Colour,
                                                 .SubtitleBytes = Text.Encoding.Unicode.GetBytes(e.Text), .CommentBytes = Text.Encoding.Unicode.GetBytes(e.Comments)}
                r.SubtitleLen = r.SubtitleBytes.Length
                r.CommentsLen = r.CommentBytes.Length
                FilePut(f, r)
            Else
                Dim textBytes() As Byte = Text.Encoding.GetEncoding(codePage).GetBytes(e.Text)
                Dim commentBytes() As Byte = Text.Encoding.GetEncoding(codePage).GetBytes(e.Comments)
                FilePut(f, New InteropTest.files.SPOTSUBTITLE With {.InCue = e.InCue, .OutCue = e.OutCue, .Align = e.Align, .Italics = e.Italics, .Outline = e.Outline, .Row = e.Row, .Colour = e.Colour,
                                            .SubtitleLen = textBytes.Length, .CommentsLen = commentBytes.Length})
                For Each b As Byte In textBytes.Concat(commentBytes)
                    FilePut(f, b)
                Next
            End If
        Next
        FileClose(f)
        Return path
    End Function

End Module
