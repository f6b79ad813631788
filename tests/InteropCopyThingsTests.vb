Imports InteropTest

''' <summary>
''' InteropCopyThings' jobs, through the control on a shown form, on Spot files the tests write.
''' </summary>
Public Class InteropCopyThingsTests
    Implements IDisposable

    ''' <summary>
    ''' The control fills the form it is shown on, and xUnit builds a new test-class instance for
    ''' each test, so every test starts with a fresh, empty control.
    ''' </summary>
    Private ReadOnly control As New InteropCopyThings With {.Dock = DockStyle.Fill}
    Private ReadOnly form As Form
    ''' <summary>
    ''' Raised events are recorded in order as strings, with any argument appended after a space, so
    ''' tests can check which host-facing events fired and what they carried.
    ''' </summary>
    Private ReadOnly events As New List(Of String)

    ''' <summary>
    ''' The cues are eight digits that the list shows in colon-separated pairs, for example
    ''' "10000212" as "10:00:02:12". The first and fourth texts both hold "hello" for the Find test,
    ''' and the others vary alignment, italics, outline, colour and comments.
    ''' </summary>
    Private Shared ReadOnly Sample As SpotFiles.Entry() = {
        New SpotFiles.Entry("10000000", "10000212", "Hello world" & vbCrLf & "second line") With {.Row = 1},
        New SpotFiles.Entry("10000300", "10000412", "Another <one>") With {.Align = 2, .Outline = &H82},
        New SpotFiles.Entry("10000500", "10000612", "The third") With {.Italics = 1, .Align = 3, .Colour = 3.5, .Comments = "a note"},
        New SpotFiles.Entry("10000700", "10000812", "Fourth hello")}

    ''' <summary>
    ''' Each host event is subscribed with a handler that appends a label, plus its argument where
    ''' there is one, to events.
    ''' </summary>
    Public Sub New()
        form = ShowOnForm(control)
        AddHandler control.NewFileOpened, Sub() events.Add("NewFileOpened")
        AddHandler control.CompareSelected, Sub() events.Add("CompareSelected")
        AddHandler control.ItemSelectionChanged, Sub(i) events.Add("ItemSelectionChanged " & i)
        AddHandler control.CtrlLKeyPress, Sub() events.Add("CtrlLKeyPress")
        AddHandler control.ImportCurrentFileRequest, Sub(f) events.Add("ImportCurrentFileRequest " & f)
        AddHandler control.InsertSelectedSubtitles, Sub() events.Add("InsertSelectedSubtitles")
    End Sub

    ''' <summary>
    ''' The form is disposed after each test, and the control goes with it.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
    End Sub

    ''' <summary>
    ''' The sample is written as a 30 fps drop-frame .sptx in the temp folder and then opened. The
    ''' path is returned so that tests can compare it with labels and properties.
    ''' </summary>
    Private Function OpenSample() As String
        Dim path As String = SpotFiles.Write("sample.sptx", Sample, frameRate:=30, dropFrame:=True)
        control.OpenFile(path)
        Return path
    End Function

    ''' <summary>
    ''' The cell texts of one row, starting with the item's own text, which is subitem 0.
    ''' </summary>
    Private Shared Function Row(ByVal list As ListView, ByVal index As Integer) As String()
        Return list.Items(index).SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text).ToArray()
    End Function

    ''' <summary>
    ''' The indices of the currently selected rows in lvCompare.
    ''' </summary>
    Private Function Selected() As Integer()
        Return control.lvCompare.SelectedIndices.Cast(Of Integer).ToArray()
    End Function

    ''' <summary>
    ''' Gives the control the host's rows: the file's own rows, each changed as change says.
    ''' </summary>
    Private Sub AddHostRows(ByVal change As Action(Of Integer, String()))
        ' Each lvCompare row is copied into the source list after change has edited its cells.
        ' Rows that change leaves alone are therefore identical on both sides.
        control.ClearSourceLV()
        For i As Integer = 0 To control.lvCompare.Items.Count - 1
            Dim cells() As String = Row(control.lvCompare, i)
            change(i, cells)
            control.AddItem(cells)
        Next
    End Sub

    ''' <summary>
    ''' Opening a file fills lvCompare, updates both labels and raises NewFileOpened once.
    ''' </summary>
    <Fact>
    Public Sub OpeningASpotFileListsItsSubtitles()
        Dim path As String = OpenSample()

        ' A CRLF in the text is shown as "/". Align 1, 2 and 3 show as Centre, Left and Right.
        ' Outline &H80 shows as None and &H82 as Boxed outline. In the last column, stored row 1
        ' shows 9 and the default 10 shows 1.
        Assert.Equal({"1", "10:00:00:00", "10:00:02:12", "Hello world/second line", "Centre", "No", "None", "9"}, Row(control.lvCompare, 0))
        ' This entry has Italics 0 but text in angle brackets, and it shows "Partial". The third
        ' entry has Italics 1 and shows "Full".
        Assert.Equal({"2", "10:00:03:00", "10:00:04:12", "Another <one>", "Left", "Partial", "Boxed outline", "1"}, Row(control.lvCompare, 1))
        Assert.Equal({"3", "10:00:05:00", "10:00:06:12", "The third", "Right", "Full", "None", "1"}, Row(control.lvCompare, 2))
        ' The count label covers all four subtitles, although only three rows are checked.
        Assert.Equal("4 subtitles", control.LabelTotalSubtitles.Text)
        Assert.Equal(path, control.LabelInfo.Text)
        Assert.Equal({"NewFileOpened"}, events)
    End Sub

    <Fact>
    Public Sub TheListFontComesFromTheLvFontSizeSetting()
        ' The control built by the constructor uses the default size of 8. Only a control built
        ' after the setting changes picks up 12.
        Assert.Equal(8.0F, control.lvCompare.Font.Size)
        Global.InteropTest.My.MySettings.Default.lvFontSize = 12
        Try
            Using other As New InteropCopyThings
                Assert.Equal(12.0F, other.lvCompare.Font.Size)
            End Using
        Finally
            ' The setting is put back in Finally so that later tests still see 8.
            Global.InteropTest.My.MySettings.Default.lvFontSize = 8
        End Try
    End Sub

    ''' <summary>
    ''' The values a host reads after a file has loaded.
    ''' </summary>
    <Fact>
    Public Sub TheHostReadsTheLoadedSubtitlesAndSettings()
        Dim path As String = OpenSample()

        Assert.Equal(path, control.fileName)
        Assert.Equal(4, control.totalSubtitles)
        Assert.Equal(30, control.frameRate)
        Assert.True(control.dropFrame)
        ' The raw text keeps its CRLF, unlike the "/" shown in the list.
        Assert.Equal("Hello world" & vbCrLf & "second line", control.SubtitleText(0))
        Assert.Equal("10:00:05:00", control.SubtitleTimeIn(2))
        Assert.Equal("10:00:06:12", control.SubtitleTimeOut(2))
        Assert.Equal(3, control.SubtitleAlignment(2))
        ' The stored row value comes back as 1 here, not the 9 that the list shows.
        Assert.Equal(1, control.SubtitleRow(0))
        ' The stored Italics value 1 comes back as -1.
        Assert.Equal(-1, control.SubtitleItalic(2))
        Assert.Equal(&H82, control.SubtitleOutline(1))
        Assert.Equal(3.5, control.SubtitleColour(2))
        Assert.Equal("a note", control.SubtitleComments(2))
        Assert.Equal("The third", control.SubHolder(2).Text)
        Assert.Equal(path, control.InfoText)
    End Sub

    ''' <summary>
    ''' Find ignores case and starts after the current selection. At the end of the list it asks a
    ''' question and, when answered Yes, starts again from the top.
    ''' </summary>
    <Fact>
    Public Sub FindSelectsTheNextSubtitleHoldingTheTextAndWrapsRound()
        OpenSample()
        control.txtFind.Text = "HELLO"

        ' Pressing Enter in the find box searches just as the button does.
        Raise(control.txtFind.TextBox, "OnKeyDown", New KeyEventArgs(Keys.Enter))
        Assert.Equal({0}, Selected())
        control.btnFind.PerformClick()
        Assert.Equal({3}, Selected())
        ' Exactly one message box is shown when the search runs past the last match.
        Assert.Equal(1, AnsweringMessageBoxes(DialogResult.Yes, Sub() control.btnFind.PerformClick()))
        Assert.Equal({0}, Selected())

        ' After a text diff has put a placeholder row first, the subtitle's own row is selected.
        control.ClearSourceLV()
        ' This host row comes before the four file rows, so DiffCalc puts a placeholder at index 0
        ' of lvCompare. The third subtitle then moves to index 3, and its number cell still reads
        ' "3".
        control.AddItem({"1", "09:00:00:00", "09:00:01:00", "Host first", "Centre", "No", "None", "1"})
        For i As Integer = 0 To 3
            control.AddItem(Row(control.lvCompare, i))
        Next
        control.DiffCalc()
        control.txtFind.Text = "third"
        control.btnFind.PerformClick()
        Assert.Equal({3}, Selected())
        Assert.Equal("3", control.lvCompare.Items(3).Text)
    End Sub

    ''' <summary>
    ''' Selections are passed to the host only after btnSync is clicked.
    ''' </summary>
    <Fact>
    Public Sub SelectionReachesTheHost()
        OpenSample()
        control.lvCompare.Items(1).Selected = True
        Assert.Empty(events.Where(Function(e) e.StartsWith("ItemSelectionChanged")))

        control.btnSync.PerformClick()
        control.lvCompare.Items(3).Selected = True
        ' After the sync, an ItemSelectionChanged carrying 1 has been raised.
        Assert.Contains("ItemSelectionChanged 1", events)
        Dim total As Integer
        ' The indices of the selected rows come back as {1, 3}, while the list shows them as
        ' numbers 2 and 4. total receives the count through ByRef.
        Assert.Equal({1, 3}, control.GetSelectedSubtitleListNumbers(total))
        Assert.Equal(2, total)

        ' Ctrl+L pressed on the list is forwarded as CtrlLKeyPress.
        Raise(control.lvCompare, "OnKeyDown", New KeyEventArgs(Keys.Control Or Keys.L))
        Assert.Contains("CtrlLKeyPress", events)
    End Sub

    <Fact>
    Public Sub CompareMarksTheHostsDifferingCellsAndStepsThroughThem()
        OpenSample()
        ' The host's copy differs from the file in the out cue of row 1 and the text of row 3.
        AddHostRows(Sub(i, cells)
                        If i = 1 Then cells(2) = "10:00:04:10"
                        If i = 3 Then cells(3) = "Fourth"
                    End Sub)

        control.Compare(0)

        ' Only the differing cell turns red, and the cells beside it stay white.
        Assert.Equal(Color.Red, control.lvCompare.Items(1).SubItems(2).BackColor)
        Assert.Equal(Color.White, control.lvCompare.Items(1).SubItems(1).BackColor)
        Assert.EndsWith("2 differences in 2 subtitles.", control.LabelInfo.Text)
        ' Next difference moves from row 1 to row 3 and then wraps back to row 1. Last difference
        ' jumps straight to row 3.
        control.btnNextDifference.PerformClick()
        Assert.Equal({1}, Selected())
        control.btnNextDifference.PerformClick()
        Assert.Equal({3}, Selected())
        control.btnNextDifference.PerformClick()
        Assert.Equal({1}, Selected())
        control.btnLastDifference.PerformClick()
        Assert.Equal({3}, Selected())
    End Sub

    ''' <summary>
    ''' Compare type 0 counts every changed column. Types 1, 2 and 3 each count only the text,
    ''' in-cue or alignment change made below.
    ''' </summary>
    <Fact>
    Public Sub EachCompareTypeCountsItsOwnColumns()
        OpenSample()
        AddHostRows(Sub(i, cells)
                        If i = 0 Then cells(3) = "Changed text"
                        If i = 1 Then cells(1) = "10:00:03:01"
                        If i = 2 Then cells(4) = "Left"
                    End Sub)
        ' The red cells across the four rows and eight columns, given as "row,column".
        Dim marked = Function() Enumerable.Range(0, 4).SelectMany(Function(r) Enumerable.Range(0, 8).Where(Function(c) control.lvCompare.Items(r).SubItems(c).BackColor = Color.Red).Select(Function(c) r & "," & c)).ToArray()

        control.Compare(0)
        Assert.Equal({"0,3", "1,1", "2,4"}, marked())
        Assert.EndsWith("3 differences in 3 subtitles.", control.LabelInfo.Text)
        control.Compare(1)
        Assert.Equal({"0,3"}, marked())
        ' With one difference, the label uses the singular forms of both nouns.
        Assert.EndsWith("1 difference in 1 subtitle.", control.LabelInfo.Text)
        control.Compare(2)
        Assert.Equal({"1,1"}, marked())
        control.Compare(3)
        Assert.Equal({"2,4"}, marked())
    End Sub

    ''' <summary>
    ''' The host lacks the file's second subtitle and has one more at the end.
    ''' </summary>
    Private Sub DiffWithHostRows()
        ' The source list gets rows 0, 2 and 3 of the file, and then a row that exists only on the
        ' host side.
        OpenSample()
        control.ClearSourceLV()
        For Each i As Integer In {0, 2, 3}
            control.AddItem(Row(control.lvCompare, i))
        Next
        control.AddItem({"4", "10:00:09:00", "10:00:09:12", "Host only", "Centre", "No", "None", "1"})
        control.DiffCalc()
    End Sub

    <Fact>
    Public Sub DiffCalcLinesBothListsUpSideBySide()
        DiffWithHostRows()

        ' After the diff, both lists have five rows, and a blank number marks a placeholder. The
        ' source has a placeholder opposite the file's second subtitle, and lvCompare has one
        ' opposite the host-only row.
        Assert.Equal({"1", "", "2", "3", "4"}, control.lvSource.Items.Cast(Of ListViewItem).Select(Function(r) r.Text))
        Assert.Equal({"1", "2", "3", "4", ""}, control.lvCompare.Items.Cast(Of ListViewItem).Select(Function(r) r.Text))
        ' The file row that the host lacks keeps all of its cells.
        Assert.Equal({"2", "10:00:03:00", "10:00:04:12", "Another <one>", "Left", "Partial", "Boxed outline", "1"}, Row(control.lvCompare, 1))
        Assert.Equal("Host only", control.lvSource.Items(4).SubItems(3).Text)
        ' Matching rows stay white. A placeholder is grey, a file row missing from the host is
        ' light red, and a host-only row is light green.
        Assert.Equal(Color.White, control.lvCompare.Items(0).BackColor)
        Assert.Equal(Color.FromArgb(230, 230, 230), control.lvSource.Items(1).BackColor)
        Assert.Equal(Color.FromArgb(255, 145, 145), control.lvCompare.Items(1).BackColor)
        Assert.Equal(Color.FromArgb(142, 238, 142), control.lvSource.Items(4).BackColor)
        Assert.EndsWith("2 subtitles different", control.LabelInfo.Text)

        ' After lvCompare is emptied, all five rows left in the source count as different, the
        ' placeholder included.
        control.ClearCompareLV()
        control.DiffCalc()
        Assert.EndsWith("5 subtitles different", control.LabelInfo.Text)
    End Sub

    <Fact>
    Public Sub OnlySubtitlesWithDifferencesAreShownAndAllAgain()
        DiffWithHostRows()
        ' btnCompare is clicked first, because a second test here shows that it enables
        ' btnShowDifferences.
        control.btnCompare.PerformClick()

        ' The first click keeps only the two differing rows in both lists, and the second click
        ' brings all five back.
        control.btnShowDifferences.PerformClick()
        Assert.Equal({"2", ""}, control.lvCompare.Items.Cast(Of ListViewItem).Select(Function(r) r.Text))
        Assert.Equal(2, control.lvSource.Items.Count)
        control.btnShowDifferences.PerformClick()
        Assert.Equal(5, control.lvCompare.Items.Count)
        Assert.Equal(5, control.lvSource.Items.Count)
    End Sub

    <Fact>
    Public Sub SubtitlesWithDifferencesAreCopiedToTheClipboard()
        DiffWithHostRows()

        control.SelectAllSubtitlesWithDifferencesToolStripMenuItem.PerformClick()

        Dim nl As String = Environment.NewLine
        ' Each copied entry is the in and out cues separated by two spaces, then the text, then a
        ' blank line. The placeholder opposite the host-only row is copied as "[Removed]".
        Assert.Equal("10:00:03:00  10:00:04:12" & nl & "Another <one>" & nl & nl & "[Removed]" & nl & nl, Clipboard.GetText())
    End Sub

    <Fact>
    Public Sub RequestsReachTheHost()
        OpenSample()

        ' Compare raises CompareSelected and enables the three difference buttons.
        control.btnCompare.PerformClick()
        Assert.Contains("CompareSelected", events)
        Assert.True(control.btnNextDifference.Enabled AndAlso control.btnLastDifference.Enabled AndAlso control.btnShowDifferences.Enabled)

        control.btnImportCurrentFileTool.PerformClick()
        control.btnImportCurrentFileTool.PerformClick()
        ' Two clicks give two distinct import requests, each naming an .sptx file.
        Dim requests = events.Where(Function(e) e.StartsWith("ImportCurrentFileRequest ")).Distinct().ToArray()
        Assert.Equal(2, requests.Length)
        Assert.All(requests, Sub(r) Assert.EndsWith(".sptx", r))

        ' Every host row gets different text, so Compare finds differences before the insert
        ' button is clicked.
        AddHostRows(Sub(i, cells) cells(3) = "x")
        control.Compare(0)
        control.btnInsertSelectedAll.PerformClick()
        Assert.Contains("InsertSelectedSubtitles", events)
        ' A later DiffCalc disables the insert button again.
        control.DiffCalc()
        Assert.False(control.btnInsertSelectedAll.Enabled)
    End Sub

    <Fact>
    Public Sub ViewOptionsChangeTheLists()
        OpenSample()
        control.btnCompare.PerformClick()

        Dim collapsed As Boolean = control.SplitLV.Panel1Collapsed
        ' The collapse button switches Panel1Collapsed whichever state it started in.
        control.btnSplitCollapse.PerformClick()
        Assert.NotEqual(collapsed, control.SplitLV.Panel1Collapsed)

        control.btnShowAllColumns.PerformClick()
        ' The first click hides columns 4 to 7 in both lists, so their widths add up to zero. The
        ' second click restores them, and column 7 returns to 80.
        Assert.All(Enumerable.Range(4, 4), Sub(c) Assert.Equal(0, control.lvCompare.Columns(c).Width + control.lvSource.Columns(c).Width))
        control.btnShowAllColumns.PerformClick()
        Assert.Equal(80, control.lvCompare.Columns(7).Width)

        control.SetOrientation(0)
        Assert.Equal(Orientation.Horizontal, control.SplitLV.Orientation)
        control.SetOrientation(1)
        Assert.Equal(Orientation.Vertical, control.SplitLV.Orientation)

        ' A right mouse-down on the list opens cmTools, which is closed again so that it does not
        ' stay on screen.
        Raise(control.lvCompare, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, 10, 10, 0))
        Assert.True(control.cmTools.Visible)
        control.cmTools.Close()
    End Sub

    <Fact>
    Public Sub ABadFileGivesAMessageAndLoadsNothing()
        ' A good file is loaded first, so the test can show that each bad file leaves it in place.
        OpenSample()
        events.Clear()
        Dim notSpot As String = IO.Path.Combine(IO.Path.GetTempPath(), "notspot.sptx")
        IO.File.WriteAllText(notSpot, New String("x"c, 400))

        ' The four bad files are 400 bytes of "x", an .sptx and an .spt whose headers claim 1000
        ' subtitles, and a version-6 file.
        For Each bad As String In {notSpot, SpotFiles.Write("count.sptx", Sample, count:=1000), SpotFiles.Write("count.spt", Sample, 1252, count:=1000), SpotFiles.Write("version.sptx", Sample, version:=6)}
            ' Each bad file shows exactly one message box.
            Assert.Equal(1, AnsweringMessageBoxes(DialogResult.OK, Sub() control.OpenFile(bad)))
        Next

        ' No event is raised, and the four subtitles already loaded remain.
        Assert.Empty(events)
        Assert.Equal(4, control.lvCompare.Items.Count)
        Assert.Equal(4, control.totalSubtitles)
    End Sub

    <Fact>
    Public Sub SingleByteTextIsDecodedInTheHeadersCharsetWithItalicMarkers()
        ' The .spt text is stored in code page 1253, and the header's charset field is given to
        ' the reader.
        Dim greek As String = SpotFiles.Write("greek.spt", {New SpotFiles.Entry("10000000", "10000212", "Καλημέρα"),
                                                            New SpotFiles.Entry("10000300", "10000412", "Ένα" & vbCrLf & "δύο") With {.Italics = 1}}, 1253, 161)

        control.OpenFile(greek)

        Assert.Equal("Καλημέρα", control.SubtitleText(0))
        ' Italics 1 in an .spt wraps each line of the text in angle brackets.
        Assert.Equal("<Ένα>" & vbCrLf & "<δύο>", control.SubtitleText(1))
        ' The list shows that italic row as Full, and the default row 10 shows 0 here.
        Assert.Equal({"2", "10:00:03:00", "10:00:04:12", "<Ένα>/<δύο>", "Centre", "Full", "None", "0"}, Row(control.lvCompare, 1))
    End Sub

    ''' <summary>
    ''' One 128-byte EBU text block: subtitle number, extension block number, in 10:00:01:00, out
    ''' 10:00:02:00, centred, then the text padded with 0x8F.
    ''' </summary>
    Private Shared Function EbuBlock(ByVal number As Short, ByVal extension As Byte, ByVal text() As Byte) As Byte()
        ' The whole block starts as the 0x8F padding. The 16-byte prefix is then cleared, so any
        ' prefix field that is not set below is zero.
        Dim block() As Byte = Enumerable.Repeat(CByte(&H8F), 128).ToArray()
        Array.Clear(block, 0, 16)
        ' The subtitle number is written as a two-byte Short in the machine's byte order at
        ' offsets 1 and 2.
        BitConverter.GetBytes(number).CopyTo(block, 1)
        block(3) = extension
        ' Bytes 5, 7, 9 and 11 hold the hour and second values of the two times.
        block(5) = 10 : block(7) = 1 : block(9) = 10 : block(11) = 2 : block(14) = 2
        text.CopyTo(block, 16)
        Return block
    End Function

    <Fact>
    Public Sub AnEbuFileIsReadBlockByBlockAfterItsHeader()
        ' The header is 1024 spaces, with only the fields written below set.
        Dim header() As Byte = Enumerable.Repeat(CByte(32), 1024).ToArray()
        Text.Encoding.ASCII.GetBytes("01").CopyTo(header, 12)
        Text.Encoding.ASCII.GetBytes("00002").CopyTo(header, 243)
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "cyrillic.stl")
        ' Both blocks numbered 1 are joined into a single subtitle "Hello world". The block
        ' numbered 2 holds only the byte &HDF.
        IO.File.WriteAllBytes(path, header.Concat(EbuBlock(1, 0, Text.Encoding.ASCII.GetBytes("Hello "))).Concat(EbuBlock(1, &HFF, Text.Encoding.ASCII.GetBytes("world"))).Concat(EbuBlock(2, &HFF, {&HDF})).ToArray())

        files.FileImportEBUFile(path)

        ' With this header, the byte &HDF is read as "п".
        Assert.Equal({"Hello world", "п"}, files.m_Subtitle.Select(Function(s) s.Text))
        ' The second subtitle has the times written into its own block.
        Assert.Equal("10:00:01:00", files.m_Subtitle(1).TimeIn)
        Assert.Equal("10:00:02:00", files.m_Subtitle(1).TimeOut)
    End Sub

    <Fact>
    Public Sub DeleteWordTakesTheSpacesOrTheLineBreakAfterTheWord()
        ' With the caret at 4, the word "two" goes, along with the two spaces after it.
        Using box As New TextBox With {.Multiline = True, .Text = "one two  "}
            box.SelectionStart = 4
            Utils.DeleteWord(box, 4)
            Assert.Equal("one ", box.Text)

            ' Here the CRLF after "two" is removed instead of spaces, which joins the lines as
            ' "one three".
            box.Text = "one two" & vbCrLf & "three"
            box.SelectionStart = 4
            Utils.DeleteWord(box, 4)
            Assert.Equal("one three", box.Text)
        End Using
    End Sub

End Class
