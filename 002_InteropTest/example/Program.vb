' Does the VB6 host's part for InteropCopyThings: a form with the control docked in it, which opens
' FILE at start, answers CompareSelected with MAINFILE's rows and prints each event the control
' raises. MAINFILE holds the host's own subtitles, one row a line, eight tab-separated columns.
Imports System.IO

Module Program

    Private Const Usage As String = "usage: InteropTestExample [FILE [MAINFILE [compare N]]]"

    Private WithEvents copyThings As InteropTest.InteropCopyThings
    Private mainFile As String
    ''' <summary>
    ''' A value of -1 means no compare N was given, so CompareSelected runs DiffCalc instead of
    ''' Compare.
    ''' </summary>
    Private compareType As Integer = -1

    Function Main(ByVal args As String()) As Integer
        ' Accepted argument counts are 0, 1, 2 and 4, where 4 needs compare as the third argument.
        ' For example, a.sptx main.txt compare 2 passes, and any three arguments are refused.
        If args.Length > 4 OrElse args.Length = 3 OrElse (args.Length = 4 AndAlso args(2) <> "compare") Then
            Console.WriteLine(Usage)
            Return 2
        End If
        If args.Length > 1 Then mainFile = args(1)
        If args.Length = 4 Then compareType = CInt(args(3))

        Dim form As New Form With {.Text = "InteropCopyThings example", .ClientSize = New Size(800, 600)}
        copyThings = New InteropTest.InteropCopyThings With {.Dock = DockStyle.Fill}
        form.Controls.Add(copyThings)
        ' Without FILE the control starts empty; otherwise the file opens once the form is shown.
        If args.Length > 0 Then AddHandler form.Shown, Sub() copyThings.OpenFile(args(0))
        Application.Run(form)
        Return 0
    End Function

    Private Sub Print(ByVal name As String, ParamArray ByVal values() As Object)
        Console.WriteLine(name & If(values.Length > 0, " " & String.Join(" | ", values), ""))
    End Sub

    Private Sub OnCompareSelected() Handles copyThings.CompareSelected
        Print("CompareSelected")
        ' Without MAINFILE the event is only printed, and the control's rows are left as they are.
        If mainFile Is Nothing Then Return
        ' Clearing first keeps rows from an earlier CompareSelected from piling up under the new
        ' ones.
        copyThings.ClearSourceLV()
        For Each line As String In File.ReadAllLines(mainFile)
            ' Each line becomes one row, with its fields in tab order.
            copyThings.AddItem(line.Split(ControlChars.Tab))
        Next
        If compareType >= 0 Then
            copyThings.Compare(compareType)
        Else
            copyThings.DiffCalc()
        End If
        ' InfoText may span several lines, and replacing the breaks keeps it on one console line.
        Print("InfoText", copyThings.InfoText.Replace(vbNewLine, " / "))
    End Sub

    Private Sub OnNewFileOpened() Handles copyThings.NewFileOpened
        Print("NewFileOpened")
        Print("fileName", copyThings.fileName, "totalSubtitles " & copyThings.totalSubtitles, "frameRate " & copyThings.frameRate, "dropFrame " & copyThings.dropFrame)
        ' With zero subtitles the loop does not run.
        For i As Integer = 0 To copyThings.totalSubtitles - 1
            Dim s As InteropTest.Subtitle = copyThings.SubHolder(i)
            ' A CRLF inside a subtitle's text becomes a slash, so each subtitle prints on one
            ' line.
            Print("subtitle " & i, s.TimeIn, s.TimeOut, s.Text.Replace(vbCrLf, "/"), s.Alignment, s.Row, s.Italic, s.Outline, s.Colour, s.Comments)
        Next
    End Sub

    ' What the host reads of the selection.
    Private Function Selection() As String
        Dim total As Integer
        ' total starts at 0 and is printed with whatever value the call leaves in it.
        Dim selected() As Integer = copyThings.GetSelectedSubtitleListNumbers(total)
        ' A Nothing array prints as an empty list after the count.
        Return "selected " & total & ": " & If(selected Is Nothing, "", String.Join(" ", selected))
    End Function

    Private Sub OnItemSelectionChanged(ByVal newIndex As Integer) Handles copyThings.ItemSelectionChanged
        Print("ItemSelectionChanged", newIndex, Selection())
    End Sub

    Private Sub OnCtrlLKeyPress() Handles copyThings.CtrlLKeyPress
        Print("CtrlLKeyPress")
    End Sub

    Private Sub OnImportCurrentFileRequest(ByVal tempFile As String) Handles copyThings.ImportCurrentFileRequest
        Print("ImportCurrentFileRequest", tempFile)
    End Sub

    Private Sub OnInsertSelectedSubtitles() Handles copyThings.InsertSelectedSubtitles
        Print("InsertSelectedSubtitles", Selection())
    End Sub

    Private Sub OnCopySelectedSubtitles() Handles copyThings.CopySelectedSubtitles
        Print("CopySelectedSubtitles")
    End Sub

    Private Sub OnCopySelectedCues() Handles copyThings.CopySelectedCues
        Print("CopySelectedCues")
    End Sub

    Private Sub OnCopySelectedText() Handles copyThings.CopySelectedText
        Print("CopySelectedText")
    End Sub

    Private Sub OnFilenameChanged(ByVal newFilename As String, ByVal numberOfSubtitles As Integer) Handles copyThings.FilenameChanged
        Print("FilenameChanged", newFilename, numberOfSubtitles)
    End Sub

    Private Sub OnClick() Handles copyThings.Click
        Print("Click")
    End Sub

    Private Sub OnDblClick() Handles copyThings.DblClick
        Print("DblClick")
    End Sub

End Module
