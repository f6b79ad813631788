' Hosts a COM-visible Windows Forms user control that loads subtitle spot files into a list view,
' compares them with a second list, and reports user actions to the COM host as events. OpenFile
' loads subtitles through files, rebuilds lvCompare and raises NewFileOpened. AddItem and
' AddItemCompare fill the two lists between the Begin and End update calls. Compare then checks
' them cell by cell, or DiffCalc runs a line diff that rebuilds both lists. Both fill the shared
' differences list, which the next and previous buttons, the show-differences filter and
' select-all all read. Find, the selection handlers and the read-only properties all treat
' zero-based subtitle index i as the row numbered i + 1.
Option Explicit On

Imports System.IO
Imports System.Windows.Forms.ComponentModel.Com2Interop
Imports System.Runtime.InteropServices
Imports System.Text
Imports DifferenceEngine

Imports System.Security.Permissions

<ComClass(InteropCopyThings.ClassId, InteropCopyThings.InterfaceId, InteropCopyThings.EventsId)> _
Partial Public Class InteropCopyThings

    Private m_Selected() As Integer
    ''' <summary>
    ''' Holds the charset number given through Charset. It starts at 0, CHARSET_WESTERN, and
    ''' CharsetToCodepage maps it to a code page whenever text is converted.
    ''' </summary>
    Private m_encoding As Integer

#Region "Constants to handle codepage types for text encoding"
    ''' <summary>
    ''' Charset numbers accepted by Charset; CharsetToCodepage turns each into its Windows code
    ''' page, for example CHARSET_GREEK, 161, into 1253.
    ''' </summary>
    Private Const CHARSET_WESTERN As Integer = 0
    Private Const CHARSET_JAPANESE As Integer = 128
    Private Const CHARSET_KOREAN As Integer = 129
    Private Const CHARSET_JOHAB As Integer = 130
    Private Const CHARSET_CHINESE_SIMPLIFIED As Integer = 134
    Private Const CHARSET_CHINESE_TRADITIONAL As Integer = 136
    Private Const CHARSET_GREEK As Integer = 161
    Private Const CHARSET_TURKISH As Integer = 162
    Private Const CHARSET_VIETNAMESE As Integer = 163
    Private Const CHARSET_HEBREW As Integer = 177
    Private Const CHARSET_ARABIC As Integer = 178
    Private Const CHARSET_BALTIC As Integer = 186
    Private Const CHARSET_CYRILLIC = 204
    Private Const CHARSET_THAI As Integer = 222
    Private Const CHARSET_CENTRAL_EUROPEAN As Integer = 238
#End Region

    ''' <summary>
    ''' The COM identity of the class and its interfaces, as the ComClass attribute gives it.
    ''' Changing them gives COM clients a different class and interface.
    ''' </summary>
    Public Const ClassId As String = "c5bcfd1b-f4b2-457f-90db-f8d816c381d9"
    Public Const InterfaceId As String = "deb6b9e7-af92-4813-84f8-82475f605a7c"
    Public Const EventsId As String = "739a9b91-dbeb-4b75-9f6e-ef40671069a2"

#Region "Interop Code"

    ''' <summary>
    ''' Runs when the assembly is registered for COM and passes the class type to
    ''' ComRegistration.RegisterControl; EditorBrowsable Never keeps it out of IntelliSense.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    <ComRegisterFunction()> _
    Private Shared Sub Register(ByVal t As Type)
        ComRegistration.RegisterControl(t)
    End Sub

    ''' <summary>
    ''' Counterpart of Register, run when the assembly is unregistered for COM.
    ''' </summary>
    <ComUnregisterFunction()> _
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Private Shared Sub Unregister(ByVal t As Type)
        ComRegistration.UnregisterControl(t)
    End Sub

    ' These are just signatures; they don't actually have any code
    ' attached to them. The real event delegate is called in the
    ' Click event.
    Public Event Click()
    Public Event DblClick()

    ' Just handle the Click event on our UserControl and fire an
    ' interop Click event. Note the Handles clause on the sub.
    Private Sub InteropUserControl_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click
        RaiseEvent Click()
    End Sub

    ' Just handle the DoubleClick    event on our UserControl and fire an
    ' interop DblClick event. Note the Handles clause on the sub.
    Private Sub InteropUserControl_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DoubleClick
        RaiseEvent DblClick()
    End Sub

    ' Expose underlying member variables as public properties 
    ' so callers can use them.
    Public Property Visible() As Boolean
        Get
            ' Passes straight through to the base Visible, so COM callers and the control itself
            ' share one value.
            Return MyBase.Visible
        End Get
        Set(ByVal value As Boolean)
            MyBase.Visible = value
        End Set
    End Property

    Public Property Enabled() As Boolean
        Get
            Return MyBase.Enabled
        End Get
        Set(ByVal value As Boolean)
            MyBase.Enabled = value
        End Set
    End Property

    ''' <summary>
    ''' Exposes ForeColor as an OLE color integer, the form COM hosts use; the helper converts in
    ''' each direction on every read and write, and no separate copy is kept.
    ''' </summary>
    Public Property ForegroundColor() As Integer
        Get
            Return ActiveXControlHelpers.GetOleColorFromColor(MyBase.ForeColor)
        End Get
        Set(ByVal value As Integer)
            MyBase.ForeColor = ActiveXControlHelpers.GetColorFromOleColor(value)
        End Set
    End Property

    Public Property BackgroundColor() As Integer
        Get
            Return ActiveXControlHelpers.GetOleColorFromColor(MyBase.BackColor)
        End Get
        Set(ByVal value As Integer)
            MyBase.BackColor = ActiveXControlHelpers.GetColorFromOleColor(value)
        End Set
    End Property

    ' You can't use the BackgroundImage property on an Interop UserControl.
    Public Overrides Property BackgroundImage() As Image
        Get
            ' Always reports no image, whatever was set.
            Return Nothing
        End Get
        Set(ByVal value As Image)
            ' A non-Nothing image only shows a notice; the base property is cleared either way, so
            ' no background image is ever kept.
            If value IsNot Nothing Then
                MsgBox("Setting the background image of an Interop UserControl is not supported, please use a PictureBox instead.",
                       MsgBoxStyle.Information Or MsgBoxStyle.OkOnly)
            End If

            MyBase.BackgroundImage = Nothing
        End Set
    End Property

    Public Overrides Sub Refresh()
        MyBase.Refresh()
    End Sub

    Private Sub UserControl_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus
        ActiveXControlHelpers.HandleFocus(Me)
    End Sub

    ' Handle the ControlAdded event to wire up all 
    ' subcontrols to make focus and validation events work
    ' properly.
    Private Sub InteropUserControl_ControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlAdded
        ' Used to detect when focus leaves the ActiveXControl.
        ActiveXControlHelpers.WireUpHandlers(e.Control, AddressOf ValidationHandler)
    End Sub

    ''' <summary>
    ''' LinkDemand for unmanaged code limits direct callers of this override to code holding that
    ''' permission. Message &amp;H7 raises Enter. Message &amp;H210 with WParam &amp;H201 or
    ''' &amp;H204 raises Enter only when focus is not already inside, so clicking a child control
    ''' still produces one Enter. Message &amp;H2 disposes the control.
    ''' </summary>
    <SecurityPermissionAttribute(SecurityAction.LinkDemand, Flags:=SecurityPermissionFlag.UnmanagedCode)>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' InPlaceActivate
        If m.Msg = &H7 Then
            OnEnter(New EventArgs())
        ElseIf ((m.Msg = &H210) AndAlso _
                    ((m.WParam.ToInt32 = &H201) OrElse (m.WParam.ToInt32 = &H204))) Then
            If Me.ContainsFocus = False Then
                OnEnter(New EventArgs())
            End If

        ElseIf m.Msg = &H2 AndAlso _
            Not Me.IsDisposed AndAlso _
        Not Me.Disposing Then
            ' The IsDisposed and Disposing checks stop a second Dispose when this message arrives
            ' while disposal is already under way.
            Dispose()
        End If
        ' Reached after any branch above, so the base control still processes every message,
        ' including ones handled here.
        MyBase.WndProc(m)
    End Sub

#End Region '"Interop Code"

#Region "Local functions"

    ''' <summary>
    ''' Subtitle index of the last Find hit. At -1 the next search starts at subtitle 0, and the
    ''' wrap-around prompt sets it back to -1.
    ''' </summary>
    Dim currentSearchIndex As Integer = -1
    ''' <summary>
    ''' Zero-based lvCompare row indexes that hold a difference. Compare or ShowDiffCalcResults
    ''' fills it in row order; the next and previous buttons and select-all read it.
    ''' </summary>
    Dim differences As New List(Of Integer)
    ''' <summary>
    ''' Diff granularity passed to DiffEngine.ProcessDiff in TextDiff; nothing in this class changes
    ''' it from Medium.
    ''' </summary>
    Dim _level As DiffEngineLevel = DiffEngineLevel.Medium
    Dim algDiffs As List(Of Integer) = New List(Of Integer)

    ''' <summary>
    ''' Builds the designer controls, sets up the toolbar renderer, disables every toolbar item but
    ''' Open and applies the list font size saved in settings. Any exception during these steps is
    ''' caught and dropped, so construction still completes with whichever steps ran before it.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        Try
            InitializeComponent()
            ' Once InitializeComponent is called, we can call OnCreateControl().
            ' OnCreateControl() is used rather than Load event since it fires
            ' not long after Load; but fires once the control is sited and everything
            ' is ready to go.  We want to delay doing things until then.
            OnCreateControl()

            ToolStripMain.Renderer = New clsMyToolStripRenderer()
            ' The renderer is cast to ToolStripProfessionalRenderer to turn off rounded edges, so
            ' clsMyToolStripRenderer must derive from that class or the cast throws.
            DirectCast(ToolStripMain.Renderer, ToolStripProfessionalRenderer).RoundedEdges = False
            ' Keeps the find box at its designed width of 100 where the toolbar sizes it by its text.
            txtFind.TextBox.MinimumSize = New Size(100, 0)

            Application.EnableVisualStyles()

            DisableToolbarButtons()

            ' Reapplies the size stored by FontSize8_Click and keeps the current font family.
            lvCompare.Font = New Font(lvCompare.Font.Name, CSng(My.Settings.lvFontSize))

            LabelInfo.Text = ""
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Attached to every child control by InteropUserControl_ControlAdded. It does nothing while
    ''' focus is still inside this control. Once focus has left, it raises Leave and, if
    ''' CausesValidation is set, Validating; a cancel sends focus back to the active child,
    ''' otherwise Validated is raised.
    ''' </summary>
    Friend Sub ValidationHandler(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me.ContainsFocus = True Then
            Exit Sub
        End If
        OnLeave(e)
        If CausesValidation = True Then
            Dim cancelArgs As System.ComponentModel.CancelEventArgs = New System.ComponentModel.CancelEventArgs
            Me.OnValidating(cancelArgs)
            ' Focus goes back only when there is an active child to take it; a cancel with no
            ' active control falls through to Validated.
            If cancelArgs.Cancel = True AndAlso Me.ActiveControl IsNot Nothing Then
                Me.ActiveControl.Focus()
            Else
                OnValidated(e)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Builds a regular or italic font of the given family and size; the caller owns the returned
    ''' Font.
    ''' </summary>
    Private Function CreateFont(fontName As String, fontSize As Single, isItalic As Boolean) As Font
        Dim st As FontStyle = FontStyle.Regular
        If isItalic Then
            st = st Or FontStyle.Italic
        End If

        Dim f As New Font(fontName, fontSize, st)
        Return f
    End Function
    ''' <summary>
    ''' Disables every toolbar item except separators and the one named btnOpen, so only opening a
    ''' file is possible until EnableButtonsAfterOpen and EnableButtonsAfterCompare turn the rest
    ''' back on.
    ''' </summary>
    Public Sub DisableToolbarButtons()
        ' Declared without a type, so it is an Object and the Name and Enabled accesses below are
        ' late-bound.
        Dim toolStripItem
        For Each toolStripItem In ToolStripMain.Items

            ' Separators are matched by exact type, so a class derived from ToolStripSeparator
            ' would be disabled like any other item.
            If toolStripItem.GetType IsNot GetType(ToolStripSeparator) Then
                Dim itemName = toolStripItem.Name
                If itemName = "btnOpen" Then
                    Continue For
                End If
                toolStripItem.Enabled = False
            End If
        Next
    End Sub
    ''' <summary>
    ''' Gets or sets the framerate
    ''' </summary>
    Public Property frameRate() As Integer
        Get
            ' No copy is kept here; the frame rate is read from and written to files each time, as
            ' is dropFrame below.
            Return files.gbTCFrameRate
        End Get
        Set(ByVal value As Integer)
            files.gbTCFrameRate = value
        End Set
    End Property
    ''' <summary>
    ''' Sets or gets the drop frame value
    ''' </summary>
    Public Property dropFrame() As Boolean
        Get
            Return files.gbDropFrame
        End Get
        Set(ByVal value As Boolean)
            files.gbDropFrame = value
        End Set
    End Property

    ''' <summary>
    ''' Charset number used by the text conversion helpers. Any value is accepted, and one not
    ''' listed in CharsetToCodepage maps to code page 0.
    ''' </summary>
    Public Property Charset() As Integer
        Get
            Return m_encoding
        End Get
        Set(ByVal value As Integer)
            m_encoding = value
        End Set
    End Property

    ''' <summary>
    ''' Encodes each character of text as a Western 1252 byte, then decodes those bytes with the
    ''' code page for Charset. With Charset 0 both code pages are 1252, so the text comes back
    ''' unchanged.
    ''' </summary>
    Private Function GetUnicodeTextFromCharset(ByVal text As String) As String
        Dim charSet As Encoding = Encoding.GetEncoding(CharsetToCodepage(CHARSET_WESTERN))
        Dim bytes() As Byte = charSet.GetBytes(text)
        charSet = Encoding.GetEncoding(CharsetToCodepage(m_encoding))
        Return charSet.GetString(bytes)
    End Function

    ''' <summary>
    ''' Reverse of GetUnicodeTextFromCharset: encodes with the Charset code page and reads the bytes
    ''' back as 1252, so a two-byte character in code page 932 becomes two one-byte characters.
    ''' Characters the chosen code page cannot encode come out as the encoder's replacement
    ''' fallback.
    ''' </summary>
    Private Function GetCharsetTextFromUnicode(ByVal text As String) As String
        Dim charSet As Encoding = Encoding.GetEncoding(CharsetToCodepage(m_encoding))
        Dim bytes() As Byte = charSet.GetBytes(text)
        charSet = Encoding.GetEncoding(CharsetToCodepage(CHARSET_WESTERN))
        Return charSet.GetString(bytes)
    End Function

    ''' <summary>
    ''' Maps a charset number to its Windows code page. A charset not listed leaves the Select
    ''' without a Return, so the function gives 0, the Integer default.
    ''' </summary>
    Private Function CharsetToCodepage(ByVal charset As Integer) As Integer
        Select Case charset
            Case CHARSET_WESTERN : Return 1252
            Case CHARSET_JAPANESE : Return 932
            Case CHARSET_KOREAN : Return 949
            Case CHARSET_JOHAB : Return 1361
            Case CHARSET_CHINESE_SIMPLIFIED : Return 936
            Case CHARSET_CHINESE_TRADITIONAL : Return 950
            Case CHARSET_GREEK : Return 1253
            Case CHARSET_TURKISH : Return 1254
            Case CHARSET_VIETNAMESE : Return 1258
            Case CHARSET_HEBREW : Return 1255
            Case CHARSET_ARABIC : Return 1256
            Case CHARSET_BALTIC : Return 1257
            Case CHARSET_CYRILLIC : Return 1251
            Case CHARSET_THAI : Return 874
            Case CHARSET_CENTRAL_EUROPEAN : Return 1250
        End Select
    End Function


    ''' <summary>
    ''' Strips colons from a timecode. Nothing, or anything shorter than 8 characters, gives an
    ''' empty string; otherwise every colon is removed, so 10:00:01:12 becomes 10000112.
    ''' </summary>
    Private Function UnformatCues(ByVal szTime As String) As String
        If szTime Is Nothing Then
            Return ""
        End If

        If szTime.Length < 8 Then
            Return ""
        End If

        szTime = Replace(szTime, ":", "")

        Return szTime

    End Function

#End Region

#Region "Find routine"
    Private Sub txtFind_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtFind.KeyDown
        ' Enter with a non-empty box searches; empty text is ignored here and in btnFind_Click, so
        ' Find is never called with an empty string.
        If (e.KeyValue = Keys.Enter) Then
            If txtFind.Text.Length > 0 Then
                Find(txtFind.Text)
            End If
        End If
    End Sub

    Private Sub btnFind_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFind.Click
        If txtFind.Text.Length > 0 Then
            Find(txtFind.Text)
        End If
    End Sub

    ''' <summary>
    ''' Searches subtitle text case-insensitively, starting after the last hit, and selects the
    ''' first matching row it finds. Reaching the end asks whether to wrap; Yes resets the start to
    ''' -1 and searches again through a recursive call.
    ''' </summary>
    Private Sub Find(ByVal strFind As String)
        If files.m_Subtitle Is Nothing Then
            Exit Sub
        End If

        SelectNone()
        ' Walks files.m_Subtitle rather than the list rows, so it matches the loaded text, not the
        ' slash-joined text shown in column 3.
        For i As Integer = currentSearchIndex + 1 To files.m_Subtitle.Length - 1
            ' InStr is 1-based and returns 0 when strFind is absent, so any positive value is a
            ' hit; CompareMethod.Text ignores case.
            Dim foundPos As Integer = InStr(files.m_Subtitle(i).Text, strFind, Microsoft.VisualBasic.CompareMethod.Text)
            ' Subtitle i is the row whose Nr is i + 1. After a text diff or the differences filter
            ' that is no longer row i, and a filtered-out subtitle has no row and is passed over.
            Dim item As ListViewItem = If(foundPos > 0, lvCompare.Items.Cast(Of ListViewItem).FirstOrDefault(Function(r) r.Text = CStr(i + 1)), Nothing)
            If item IsNot Nothing Then
                ' Keeps files.SubNr in step with the subtitle just found.
                files.SubNr = i

                ' Remembering i makes the next Enter or Find click continue from the subtitle
                ' after this one.
                currentSearchIndex = i
                item.Focused = True
                item.Selected = True
                item.EnsureVisible()
                ' Focus returns to the find box so Enter can be pressed again for the next hit,
                ' while the row stays selected.
                txtFind.Focus()
                Exit Sub
            End If
        Next

        If MsgBox("End of file reached. Search from the beginning?", MsgBoxStyle.Question + MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            currentSearchIndex = -1
            Find(strFind)
        End If
    End Sub

#End Region

#Region "Read-only public properties"

    ' Public read-only properties for InteropToolBarTest

    Public ReadOnly Property SubHolder(ByVal index As Integer) As Subtitle
        Get
            ' Each indexed property here reads subtitle index straight from files.m_Subtitle. The
            ' index is zero-based, one less than the row number in the list, and an index outside
            ' the array throws.
            Return files.m_Subtitle(index)
        End Get
    End Property

    Public ReadOnly Property SubtitleText(ByVal index As Integer) As String
        Get
            Return files.m_Subtitle(index).Text
        End Get
    End Property

    Public ReadOnly Property SubtitleTimeIn(ByVal index As Integer) As String
        Get
            Return files.m_Subtitle(index).TimeIn
        End Get
    End Property

    Public ReadOnly Property SubtitleTimeOut(ByVal index As Integer) As String
        Get
            Return files.m_Subtitle(index).TimeOut
        End Get
    End Property

    Public ReadOnly Property SubtitleAlignment(ByVal index As Integer) As Integer
        Get
            Return files.m_Subtitle(index).Alignment
        End Get
    End Property

    Public ReadOnly Property SubtitleRow(ByVal index As Integer) As Integer
        Get
            Return files.m_Subtitle(index).Row
        End Get
    End Property

    Public ReadOnly Property SubtitleItalic(ByVal index As Integer) As Integer
        Get
            Return CInt(files.m_Subtitle(index).Italic)
        End Get
    End Property

    Public ReadOnly Property SubtitleOutline(ByVal index As Integer) As Integer
        Get
            Return files.m_Subtitle(index).Outline
        End Get
    End Property

    Public ReadOnly Property SubtitleColour(ByVal index As Integer) As Double
        Get
            Return files.m_Subtitle(index).Colour
        End Get
    End Property

    Public ReadOnly Property SubtitleComments(ByVal index As Integer) As String
        Get
            Return files.m_Subtitle(index).Comments
        End Get
    End Property

    ''' <summary>
    ''' Lets the host replace the info label text, which OpenFile, Compare and the text diff also
    ''' overwrite.
    ''' </summary>
    Public Property InfoText() As String
        Get
            Return LabelInfo.Text
        End Get
        Set(ByVal value As String)
            LabelInfo.Text = value
        End Set
    End Property

    Public ReadOnly Property fileName() As String
        Get
            ' Set only by a successful OpenFile, so it is Nothing before any file is opened.
            Return m_fileName
        End Get
    End Property

    Public ReadOnly Property totalSubtitles() As Integer
        Get
            ' Subtitle count from the last successful OpenFile, 0 before one.
            Return m_TotalSubtitles
        End Get
    End Property

    ''' <summary>
    ''' Returns the lvCompare row indexes of the selected rows in ascending order and sets
    ''' totalSubtitles to how many there are; rows 2 and 5 selected give {2, 5} and 2. With no file
    ''' loaded or nothing selected it returns Nothing and leaves totalSubtitles as the caller passed
    ''' it.
    ''' </summary>
    Public Function GetSelectedSubtitleListNumbers(ByRef totalSubtitles As Integer) As Integer()
        Dim selectedIndices() As Integer
        Dim currentIndex As Integer

        If files.m_Subtitle Is Nothing Then
            Exit Function
        End If

        If (Me.lvCompare.SelectedIndices.Count = 0) Then
            Exit Function
        End If

        currentIndex = -1


        For i As Integer = 0 To Me.lvCompare.Items.Count - 1
            If (Me.lvCompare.Items(i).Selected = True) Then
                currentIndex += 1
                ' The array grows by one element per selected row and keeps earlier entries.
                ReDim Preserve selectedIndices(currentIndex)
                selectedIndices(currentIndex) = i
            End If
        Next

        totalSubtitles = currentIndex + 1
        Return selectedIndices

    End Function

    Friend Sub SelectAll()
        ' BeginUpdate and EndUpdate bracket the loop so the list redraws once rather than once per
        ' row.
        Me.lvCompare.BeginUpdate()

        For i As Integer = 0 To Me.lvCompare.Items.Count - 1
            Me.lvCompare.Items(i).Selected = True
        Next

        Me.lvCompare.EndUpdate()
    End Sub

#End Region


#Region "Enable / disable Copy Menu Items"
    ''' <summary>
    ''' Only the insert button is driven here; Compare turns it on and DiffCalc turns it off.
    ''' </summary>
    Private Sub SetCopyItemsState(ByVal enabled As Boolean)
        Me.btnInsertSelectedAll.Enabled = enabled
    End Sub


#End Region

#Region "Events"

    ''' <summary>
    ''' Events raised to the COM host; the control does none of the inserting, copying or comparing
    ''' itself and only reports the request.
    ''' </summary>
    Public Event InsertSelectedSubtitles()
    Public Event CopySelectedSubtitles()
    Public Event CopySelectedCues()
    Public Event CopySelectedText()
    Public Event CompareSelected()
    ''' <summary>
    ''' newIndex is the zero-based subtitle index, the row number minus one.
    ''' </summary>
    Public Event ItemSelectionChanged(ByVal newIndex As Integer)
    Public Event CtrlLKeyPress()
    Public Event FilenameChanged(ByVal newFilename As String, ByVal numberOfSubtitles As Integer)
    ''' <summary>
    ''' tempFile is a .sptx path in the temp folder that does not exist yet.
    ''' </summary>
    Public Event ImportCurrentFileRequest(ByVal tempFile As String)
    Public Event NewFileOpened()

#End Region

#Region "Open / save files"

    Private m_fileName As String
    Private m_TotalSubtitles As Integer
    ''' <summary>
    ''' Position within differences for the next and previous buttons; Compare sets it to -1 so the
    ''' first Next shows entry 0.
    ''' </summary>
    Private foundPos As Integer

    ''' <summary>
    ''' Shows a file picker limited to .sptx and .spt files and opens the chosen file; cancelling
    ''' does nothing.
    ''' </summary>
    Public Sub ShowOpenDialogue()
        Dim od As New OpenFileDialog
        od.Filter = "Spot files (*.sptx; *spt)|*.sptx;*.spt"
        od.FileName = "*.sptx;*.spt"
        If od.ShowDialog() = DialogResult.OK Then
            OpenFile(od.FileName)
        End If
        od.Dispose()
    End Sub

    Public Sub OpenFile(ByVal fileName As String)

        Dim importMode As SubTypeEnum
        ' The extension is checked case-insensitively; any other extension leaves importMode at
        ' the enum's zero value.
        If (fileName.ToLower().EndsWith(".sptx")) Then
            importMode = SubTypeEnum.Stx
        ElseIf (fileName.ToLower().EndsWith(".spt")) Then
            importMode = SubTypeEnum.SpotText
        End If

        ' The steps below run only on a successful import; a failed import leaves the list, labels
        ' and stored file name as they were.
        If files.ImportFile(fileName, CInt(importMode)) = True Then
            files.SubNr = 0
            Me.LabelTotalSubtitles.Text = ""
            EnableButtonsAfterOpen()
            AddSubtitlesToListView()
            m_TotalSubtitles = files.m_Subtitle.Length
            m_fileName = fileName
            LabelInfo.Text = fileName
            LabelTotalSubtitles.Text = CStr(files.m_Subtitle.Length) & " subtitles"
            ' Raised once fileName and totalSubtitles describe the new file.
            RaiseEvent NewFileOpened()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds lvCompare from files.m_Subtitle, one row per subtitle. Its columns are number, time
    ''' in, time out, text, alignment, italic, outline and a row value.
    ''' </summary>
    Private Sub AddSubtitlesToListView()
        ' Eight column values, indexes 0 to 7; the same array is refilled for each row.
        Dim itms(7) As String

        lvCompare.BeginUpdate()

        lvCompare.Items.Clear()

        For sub_nr As Integer = 0 To files.m_Subtitle.Length - 1
            ' Row numbers start at 1, so subtitle i shows as i + 1, the rule Find and the
            ' selection handlers rely on.
            itms(0) = (sub_nr + 1).ToString
            itms(1) = files.m_Subtitle(sub_nr).TimeIn
            itms(2) = files.m_Subtitle(sub_nr).TimeOut
            ' Line breaks are shown as slashes, and column 7 below counts lines by splitting on
            ' that slash.
            itms(3) = files.m_Subtitle(sub_nr).Text.Replace(vbNewLine, "/")
            itms(4) = Utils.HAlignToString(files.m_Subtitle(sub_nr).Alignment)

            If (files.m_Subtitle(sub_nr).Italic) Then
                itms(5) = "Full"
            Else
                ' Text not flagged italic but containing both < and > is reported as Partial.
                If (itms(3).Contains("<") AndAlso itms(3).Contains(">")) Then
                    itms(5) = "Partial"
                Else
                    itms(5) = "No"
                End If

            End If

            ' Outline codes &H80 to &H85 get names; any other value is shown as None, the same as
            ' &H80.
            Select Case files.m_Subtitle(sub_nr).Outline
                Case &H80 : itms(6) = "None"
                Case &H81 : itms(6) = "Unboxed outline"
                Case &H82 : itms(6) = "Boxed outline"
                Case &H83 : itms(6) = "Ghost boxed outline"
                Case &H84 : itms(6) = "Stripe outline"
                Case &H85 : itms(6) = "Ghost stripe outline"
                Case Else : itms(6) = "None"
            End Select

            ' Distance of Row from 11, minus the line count, plus 1. Row 1 with one line gives 10
            ' - 1 + 1 = 10, and Row 10 with text a/b gives 1 - 2 + 1 = 0.
            itms(7) = CStr(Math.Abs(files.m_Subtitle(sub_nr).Row - 11) - itms(3).Split("/"c).Length + 1)

            Dim lvi As New ListViewItem(itms)
            lvCompare.Items.Add(lvi)

        Next

        lvCompare.EndUpdate()

    End Sub

#End Region

#Region "Jump to differences"
    ''' <summary>
    ''' Moves to the next entry in differences, wrapping from the last back to the first, and
    ''' selects and scrolls to that row. After Compare sets foundPos to -1, the first click shows
    ''' entry 0.
    ''' </summary>
    Private Sub btnNextDifference_Click(sender As Object, e As EventArgs) Handles btnNextDifference.Click
        If (differences Is Nothing) Then
            Exit Sub
        End If
        If (differences.Count = 0) Then
            Exit Sub
        End If

        SelectNone()
        foundPos = foundPos + 1

        Try
            If foundPos > differences.Count - 1 Then
                foundPos = 0

            End If
            ' An index not present in the list throws, and the empty Catch ignores it, leaving no
            ' row selected.
            Me.lvCompare.Items(differences(foundPos)).Selected = True
            Me.lvCompare.EnsureVisible(differences(foundPos))
            Me.lvCompare.Focus()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Moves to the previous entry in differences, wrapping from the first to the last. From
    ''' foundPos -1 the first click reaches -2, which wraps to Count - 1, the last difference.
    ''' </summary>
    Private Sub btnLastDifference_Click(sender As Object, e As EventArgs) Handles btnLastDifference.Click
        If (differences Is Nothing) Then
            Exit Sub
        End If
        If (differences.Count = 0) Then
            Exit Sub
        End If

        SelectNone()
        foundPos = foundPos - 1

        Try
            If foundPos < 0 Then

                foundPos = differences.Count - 1

            End If
            Me.lvCompare.Items(differences(foundPos)).Selected = True
            Me.lvCompare.EnsureVisible(differences(foundPos))
            Me.lvCompare.Focus()

        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "lv events"

    ''' <summary>
    ''' Starts a copy-only drag carrying the plain text InteropCopyFile, which a drop target can
    ''' test for; the dragged rows themselves are not put in the data.
    ''' </summary>
    Private Sub lv_ItemDrag(sender As Object, e As ItemDragEventArgs) Handles lvCompare.ItemDrag
        ' Stores information about the drag, including the data we want
        ' it to carry and which effects are allowed.
        Dim myData As New DataObject(DataFormats.Text, "InteropCopyFile")

        'using our custom drag data and allow it to have its effect
        lvCompare.DoDragDrop(myData, DragDropEffects.Copy)

    End Sub
    ''' <summary>
    ''' Updates the count label on every selection change. When a row becomes selected and Sync is
    ''' checked, it then raises ItemSelectionChanged with that row's subtitle index. With several
    ''' rows selected, the lowest selected index is used instead of the changed one.
    ''' </summary>
    Private Sub lvCompare_ItemSelectionChanged(sender As Object, e As ListViewItemSelectionChangedEventArgs) Handles lvCompare.ItemSelectionChanged

        Dim itm As Integer

        Try

            Dim iResult As Integer = Me.lvCompare.SelectedIndices.Count
            Dim selectedSubtitles As String = ""
            If (iResult > 1) Then
                selectedSubtitles = " selected"
            ElseIf (iResult = 1) Then
                selectedSubtitles = " selected"
            ElseIf (iResult = 0) Then
                selectedSubtitles = " selected"
            End If

            ' With 120 subtitles and 3 selected the label reads 120 subtitles, 3 selected; the Try
            ' covers files.m_Subtitle being Nothing before a file is opened.
            LabelTotalSubtitles.Text = CStr(files.m_Subtitle.Length) + " subtitles, " + CStr(Me.lvCompare.SelectedIndices.Count) + selectedSubtitles

        Catch ex As Exception

        End Try

        If (e.IsSelected) Then

            If (Me.lvCompare.SelectedIndices.Count) > 1 Then
                itm = Me.lvCompare.SelectedIndices.Item(0)
            Else
                itm = e.ItemIndex
            End If

            ' Rows with an empty number, time out or text, such as text diff placeholders, are
            ' skipped. Otherwise the number column minus one is the subtitle index, so row 5
            ' raises 4.
            If (Me.lvCompare.Items(itm).SubItems(0).Text <> "" AndAlso Me.lvCompare.Items(itm).SubItems(2).Text <> "" AndAlso Me.lvCompare.Items(itm).SubItems(3).Text <> "") Then
                If (btnSync.Checked) Then
                    RaiseEvent ItemSelectionChanged(CInt(Me.lvCompare.Items(itm).SubItems(0).Text) - 1)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same as the lvCompare handler, but it checks columns 1 to 3 and raises whether or not Sync
    ''' is checked.
    ''' </summary>
    Private Sub lvSource_ItemSelectionChanged(sender As Object, e As ListViewItemSelectionChangedEventArgs) Handles lvSource.ItemSelectionChanged
        Dim itm As Integer

        If (e.IsSelected) Then

            If (Me.lvSource.SelectedIndices.Count) > 1 Then
                itm = Me.lvSource.SelectedIndices.Item(0)
            Else
                itm = e.ItemIndex
            End If

            If (Me.lvSource.Items(itm).SubItems(1).Text <> "" AndAlso Me.lvSource.Items(itm).SubItems(2).Text <> "" AndAlso Me.lvSource.Items(itm).SubItems(3).Text <> "") Then
                RaiseEvent ItemSelectionChanged(CInt(Me.lvSource.Items(itm).SubItems(0).Text) - 1)
            End If
        End If

    End Sub

    Private Sub lv_KeyDown(sender As Object, e As KeyEventArgs) Handles lvCompare.KeyDown
        ' Ctrl+L in the compare list is passed to the host as CtrlLKeyPress; e.Handled is not set,
        ' so the list still gets the key.
        If e.Control = True AndAlso e.KeyCode = Keys.L Then
            RaiseEvent CtrlLKeyPress()
        End If
    End Sub
#End Region

#Region "Set font size"
    ''' <summary>
    ''' Clears selection and focus on every lvCompare row, used before Find, the difference buttons
    ''' and select-all mark their own rows.
    ''' </summary>
    Private Sub SelectNone()
        Me.lvCompare.BeginUpdate()

        For i As Integer = 0 To Me.lvCompare.Items.Count - 1
            Me.lvCompare.Items(i).Selected = False
            Me.lvCompare.Items(i).Focused = False
        Next

        Me.lvCompare.EndUpdate()
    End Sub

    Private m_fontSizeSmall As Boolean
    ''' <summary>
    ''' Sets the compare list font size from the clicked item's name, FontSize8 to FontSize16, and
    ''' stores it in settings, which the constructor reads.
    ''' </summary>
    Private Sub FontSize8_Click(sender As Object, e As EventArgs)

        Dim fontSize As Single

        If (DirectCast(sender, ToolStripMenuItem).Name = "FontSize8") Then
            fontSize = 8
        ElseIf (DirectCast(sender, ToolStripMenuItem).Name = "FontSize10") Then
            fontSize = 10

        ElseIf (DirectCast(sender, ToolStripMenuItem).Name = "FontSize12") Then
            fontSize = 12
        ElseIf (DirectCast(sender, ToolStripMenuItem).Name = "FontSize14") Then
            fontSize = 14
        ElseIf (DirectCast(sender, ToolStripMenuItem).Name = "FontSize16") Then
            fontSize = 16
        End If

        Me.lvCompare.Font = New System.Drawing.Font(Me.lvCompare.Font.Name, fontSize)

        My.Settings.lvFontSize = CInt(fontSize)
    End Sub

#End Region

#Region "right-click down for options"

    Private Sub lv_MouseDown(sender As Object, e As MouseEventArgs) Handles lvCompare.MouseDown
        ' Any right-click shows cmTools, whether or not it lands on a row.
        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            ' This point is screen coordinates.
            ' Show the context menu from the current mouse location.
            Me.cmTools.Show(Control.MousePosition.X, Control.MousePosition.Y)
        End If

    End Sub
#End Region

#Region "Set splitview orientation"
    ''' <summary>
    ''' orientation is cast to the Orientation enum, so 0 gives Horizontal, panels stacked, and 1
    ''' gives Vertical, panels side by side.
    ''' </summary>
    Sub SetOrientation(orientation As Integer)
        SplitLV.Orientation = CType(orientation, Orientation)
    End Sub

#End Region

#Region "Show/hide attributes"
    Private Sub btnShowAllColumns_Click(sender As Object, e As EventArgs) Handles btnShowAllColumns.Click

        ' The button's check is toggled by hand; columns from index 4 on are shown when it ends
        ' checked and hidden when unchecked.
        btnShowAllColumns.Checked = Not btnShowAllColumns.Checked

        ShowHideAttributes(Not btnShowAllColumns.Checked)
    End Sub

    Private Sub btnFullRowSelect_Click(sender As Object, e As EventArgs) Handles btnFullRowSelect.Click
        lvCompare.FullRowSelect = Not lvCompare.FullRowSelect
    End Sub

#End Region

#Region "Add/Clear listviews"
    ''' <summary>
    ''' Appends one row to lvSource, items(0) being the number column and the rest its subitems;
    ''' wrapping many calls in BeginUpdateSource and EndUpdateSource redraws once at the end.
    ''' </summary>
    Public Sub AddItem(ByRef items() As String)
        Dim lvitem As New ListViewItem(items)
        lvSource.Items.Add(lvitem)
    End Sub

    Public Sub AddItemCompare(ByRef items() As String)
        Dim lvitem As New ListViewItem(items)
        lvCompare.Items.Add(lvitem)
    End Sub

    ''' <summary>
    ''' Each Begin must be matched by its End, or the list stops redrawing.
    ''' </summary>
    Public Sub BeginUpdateCompare()
        lvCompare.BeginUpdate()
    End Sub

    Public Sub EndUpdatecompare()
        lvCompare.EndUpdate()
    End Sub

    Public Sub BeginUpdateSource()
        lvSource.BeginUpdate()
    End Sub

    Public Sub EndUpdateSource()
        lvSource.EndUpdate()
    End Sub

    Public Sub ClearCompareLV()
        lvCompare.Items.Clear()
    End Sub

    Public Sub ClearSourceLV()
        lvSource.Items.Clear()
    End Sub

#End Region

#Region "Compare with file on disk"

    ''' <summary>
    ''' Compares lvCompare with lvSource row by row and cell by cell, marks differing cells with
    ''' bold white text on red, and lists rows that hold at least one. compareType 0 checks all
    ''' columns, 1 only column 3, 2 columns 1 and 2, and 3 columns 4 on. Differing cells outside the
    ''' chosen columns stay plain. Nothing happens if either list is empty.
    ''' </summary>
    Public Sub Compare(compareType As Integer)
        If lvCompare.Items.Count = 0 Or lvSource.Items.Count = 0 Then
            Return
        End If

        SetCopyItemsState(True)

        ' Collapses the split container's first panel so only the second one shows.
        SplitLV.Panel1Collapsed = True

        Dim row As Integer = 0

        ' Resets every cell to plain first, so marks from an earlier compare never carry over.
        ClearDifferences()

        ' Used to count the number of differences
        Dim numberOfDifferences As Integer = 0
        Dim currentIndex As Integer = 0
        Dim diffInRow As Boolean
        Dim differencesString As String
        Dim subtitleString As String

        differences.Clear()

        diffInRow = False

        lvCompare.BeginUpdate()

        ' Rows of lvCompare beyond the length of lvSource are left untouched and uncounted.
        For Each lvitem As ListViewItem In lvCompare.Items
            diffInRow = False
            If row <= lvSource.Items.Count - 1 Then
                ' With UseItemStyleForSubItems on, per-cell colors and fonts would be ignored in
                ' favour of the row's style.
                lvCompare.Items(row).UseItemStyleForSubItems = False
                currentIndex = 0
                For Each lvsubitem As ListViewItem.ListViewSubItem In lvitem.SubItems

                    ' Cells are matched by position, so each lvSource row needs at least as many
                    ' subitems as the lvCompare row or this index throws.
                    If lvsubitem.Text <> lvSource.Items(row).SubItems(currentIndex).Text Then
                        Select Case compareType
                            Case 0 'Exact
                                lvCompare.Items(row).SubItems(currentIndex).BackColor = Color.Red
                                lvCompare.Items(row).SubItems(currentIndex).ForeColor = Color.White
                                lvCompare.Items(row).SubItems(currentIndex).Font = New Font(lvCompare.Font, FontStyle.Bold)
                                ' numberOfDifferences counts cells, while differences records each
                                ' row once.
                                numberOfDifferences += 1
                                diffInRow = True
                            Case 1 'only text
                                If currentIndex = 3 Then
                                    lvCompare.Items(row).SubItems(currentIndex).BackColor = Color.Red
                                    lvCompare.Items(row).SubItems(currentIndex).ForeColor = Color.White
                                    lvCompare.Items(row).SubItems(currentIndex).Font = New Font(lvCompare.Font, FontStyle.Bold)
                                    numberOfDifferences += 1
                                    diffInRow = True
                                End If
                            Case 2
                                If currentIndex = 1 Or currentIndex = 2 Then
                                    lvCompare.Items(row).SubItems(currentIndex).BackColor = Color.Red
                                    lvCompare.Items(row).SubItems(currentIndex).ForeColor = Color.White
                                    lvCompare.Items(row).SubItems(currentIndex).Font = New Font(lvCompare.Font, FontStyle.Bold)
                                    numberOfDifferences += 1
                                    diffInRow = True
                                End If
                            Case 3 'text and above
                                If currentIndex >= 4 Then
                                    lvCompare.Items(row).SubItems(currentIndex).BackColor = Color.Red
                                    lvCompare.Items(row).SubItems(currentIndex).ForeColor = Color.White
                                    lvCompare.Items(row).SubItems(currentIndex).Font = New Font(lvCompare.Font, FontStyle.Bold)
                                    numberOfDifferences += 1
                                    diffInRow = True
                                End If

                        End Select

                    Else
                        lvCompare.Items(row).SubItems(currentIndex).BackColor = Color.White
                        lvCompare.Items(row).SubItems(currentIndex).ForeColor = Color.Black
                        lvCompare.Items(row).SubItems(currentIndex).Font = New Font(lvCompare.Font, FontStyle.Regular)
                    End If
                    currentIndex += 1
                Next
                If diffInRow Then
                    differences.Add(lvitem.Index)
                End If
                row += 1
            End If
        Next

        lvCompare.EndUpdate()

        SelectNone()

        If numberOfDifferences > 0 Then
            ' Scrolls so the first differing row is at the top and focuses it without selecting
            ' it.
            lvCompare.TopItem = lvCompare.Items(differences(0))
            lvCompare.Items(differences(0)).Focused = True
            lvCompare.Focus()
        End If

        Me.btnLastDifference.Enabled = numberOfDifferences > 0
        Me.btnNextDifference.Enabled = numberOfDifferences > 0

        foundPos = -1


        If (numberOfDifferences = 1) Then
            differencesString = " difference in "
        Else
            differencesString = " differences in "
        End If

        If (differences.Count = 1) Then
            subtitleString = " subtitle."
        Else
            subtitleString = " subtitles."
        End If

        ' Two cells differing in one row read 2 differences in 1 subtitle., on the line after the
        ' file name.
        LabelInfo.Text = m_fileName + vbNewLine + CStr(numberOfDifferences) + differencesString + CStr(differences.Count) + subtitleString
    End Sub

    Private Sub btnInsertSelectedAll_Click(sender As Object, e As EventArgs) Handles btnInsertSelectedAll.Click
        RaiseEvent InsertSelectedSubtitles()
    End Sub

    Private Sub CopySelectedSubtitlesToMainFile_Click(sender As Object, e As EventArgs)
        RaiseEvent CopySelectedSubtitles()
    End Sub


    Private Sub CopySelectedTextToMainFile_Click(sender As Object, e As EventArgs)
        RaiseEvent CopySelectedText()
    End Sub

    Private Sub CopySelectedCuesToMainFile_Click(sender As Object, e As EventArgs)
        RaiseEvent CopySelectedCues()
    End Sub

    ''' <summary>
    ''' Selects every row listed in differences and copies them to the clipboard; a listed index not
    ''' in the list throws and is skipped by the empty Catch.
    ''' </summary>
    Private Sub SelectAllSubtitlesWithDifferencesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SelectAllSubtitlesWithDifferencesToolStripMenuItem.Click
        If (differences IsNot Nothing) Then
            If (differences.Count > 0) Then
                SelectNone()


                For l As Integer = 0 To differences.Count - 1
                    Try
                        Me.lvCompare.Items(differences.Item(l)).Selected = True
                    Catch ex As Exception

                    End Try
                Next
                lvCompare.Focus()
                CopySelectionToClipboard()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes each selected row as time in and time out separated by two spaces, then the
    ''' slash-joined text, then a blank line. A row with an empty number, a placeholder from the
    ''' text diff, is written as [Removed]. With nothing selected it shows a message and leaves the
    ''' clipboard alone.
    ''' </summary>
    Private Sub CopySelectionToClipboard()
        If lvCompare.SelectedIndices.Count = 0 Then
            MsgBox("No subtitles selected!", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information)
            Return
        End If

        Dim stCopy As New StringBuilder

        For x As Integer = 0 To lvCompare.Items.Count - 1
            If (lvCompare.Items(x).Selected) Then
                Try
                    If lvCompare.Items(x).SubItems(0).Text <> "" Then
                        ' For 10:00:00:00, 10:00:02:00 and text Hi/there the lines are 10:00:00:00
                        ' 10:00:02:00, then Hi/there, then a blank line.
                        stCopy.AppendLine(lvCompare.Items(x).SubItems(1).Text + "  " + lvCompare.Items(x).SubItems(2).Text)
                        stCopy.AppendLine(lvCompare.Items(x).SubItems(3).Text)
                        stCopy.AppendLine()
                    Else
                        stCopy.AppendLine("[Removed]")
                        stCopy.AppendLine()
                    End If


                Catch ex As Exception

                End Try
            End If

        Next
        Clipboard.SetText(stCopy.ToString)
    End Sub

#Region "Show/clones"
    Private Sub btnShowDifferences_Click(sender As Object, e As EventArgs) Handles btnShowDifferences.Click
        ' Toggled by hand: checked hides unchanged rows, unchecked restores the full lists from
        ' the clones.
        btnShowDifferences.Checked = Not btnShowDifferences.Checked

        If btnShowDifferences.Checked Then
            ShowSubtitlesWithDifferences()
        Else
            ShowAllSubtitles()
        End If
    End Sub

    ''' <summary>
    ''' Restores both lists from the copies taken by ShowSubtitlesWithDifferences, replacing
    ''' whatever they hold now.
    ''' </summary>
    Private Sub ShowAllSubtitles()
        CloneToLV(lvSourceClone, lvSource)
        CloneToLV(lvCompareClone, lvCompare)
    End Sub

    ''' <summary>
    ''' Copies both lists into their hidden clones, then removes every row whose item background is
    ''' white, the color the text diff gives unchanged rows. Removal runs from the last row down so
    ''' the indexes still to be checked do not shift.
    ''' </summary>
    Private Sub ShowSubtitlesWithDifferences()
        LVToClone(Me.lvSource, lvSourceClone)
        LVToClone(Me.lvCompare, lvCompareClone)

        lvCompare.BeginUpdate()


        For x As Integer = Me.lvCompare.Items.Count - 1 To 0 Step -1
            If Me.lvCompare.Items(x).BackColor = Color.White Then
                Me.lvCompare.Items.RemoveAt(x)
            End If
        Next

        lvCompare.EndUpdate()

        lvSource.BeginUpdate()


        For x As Integer = Me.lvSource.Items.Count - 1 To 0 Step -1
            If Me.lvSource.Items(x).BackColor = Color.White Then
                Me.lvSource.Items.RemoveAt(x)
            End If
        Next

        lvSource.EndUpdate()

    End Sub

    ''' <summary>
    ''' Replaces lvClone's rows with clones of lv's rows; cloning is needed because one ListViewItem
    ''' cannot belong to two lists.
    ''' </summary>
    Private Sub LVToClone(ByVal lv As System.Windows.Forms.ListView, ByVal lvClone As System.Windows.Forms.ListView)
        lvClone.BeginUpdate()
        lvClone.Items.Clear()
        For Each lvItem As System.Windows.Forms.ListViewItem In lv.Items
            lvClone.Items.Add(lvItem.Clone)
        Next
        lvClone.EndUpdate()
    End Sub

    Private Sub CloneToLV(ByVal lvClone As System.Windows.Forms.ListView, ByVal lv As System.Windows.Forms.ListView)
        lv.BeginUpdate()
        lv.Items.Clear()
        For Each lvItem As System.Windows.Forms.ListViewItem In lvClone.Items
            lv.Items.Add(lvItem.Clone)
        Next
        lv.EndUpdate()
    End Sub

#End Region

#End Region

#Region "Compare with disk"


    ''' <summary>
    ''' Gives every cell of lvCompare a white background, black text and a regular font, with
    ''' UseItemStyleForSubItems off so the per-cell style shows.
    ''' </summary>
    Private Sub ClearDifferences()
        Dim currentIndex As Integer = 0

        lvCompare.BeginUpdate()

        For Each lvitem As ListViewItem In Me.lvCompare.Items
            Me.lvCompare.Items(lvitem.Index).UseItemStyleForSubItems = False
            currentIndex = 0
            For Each lvsubitem As ListViewItem.ListViewSubItem In lvitem.SubItems
                For i As Integer = 0 To lvitem.SubItems.Count - 1
                    lvCompare.Items(lvitem.Index).SubItems(currentIndex).BackColor = Color.White
                    lvCompare.Items(lvitem.Index).SubItems(currentIndex).ForeColor = Color.Black
                    lvCompare.Items(lvitem.Index).SubItems(currentIndex).Font = New Font(lvCompare.Font, FontStyle.Regular)
                Next
                currentIndex += 1
            Next

        Next
        lvCompare.EndUpdate()
    End Sub

#End Region

#Region "Do text based differences"
    Private Sub btnCompare_ButtonClick(sender As Object, e As EventArgs) Handles btnCompare.Click
        ' Enables the difference navigation, filter and split buttons, then asks the host to run
        ' the compare.
        EnableButtonsAfterCompare()
        RaiseEvent CompareSelected()

    End Sub

    Public Sub DiffCalc()
        ' Turns off the insert button, then runs the line diff, which rebuilds both lists with
        ' paired and placeholder rows.
        SetCopyItemsState(False)
        TextDiff(Me.lvSource, Me.lvCompare)
    End Sub

    ''' <summary>
    ''' Writes each list to its own temp file, one line per row, diffs the two files with
    ''' DiffEngine, then clears both lists and rebuilds them from the result. Columns from 1 on are
    ''' written with || after each, so the number column never makes rows differ. An empty cell is
    ''' written as a space so it still splits back into its own column.
    ''' </summary>
    Private Sub TextDiff(lViewSource As ListView, lViewCompare As ListView)
        Dim tempFileName As String
        Dim tempFileNameB As String

        tempFileName = Path.GetTempFileName()
        tempFileNameB = Path.GetTempFileName()

        Dim sb As New StringBuilder()

        For row As Integer = 0 To lViewSource.Items.Count - 1
            For column As Integer = 1 To lViewSource.Items(row).SubItems.Count - 1
                Try
                    If lViewSource.Items(row).SubItems(column).Text = "" Then
                        sb.Append(" ||")
                    Else
                        sb.Append(lViewSource.Items(row).SubItems(column).Text + "||")
                    End If
                Catch ex As Exception

                End Try

            Next
            sb.AppendLine()
        Next

        Using sw As New StreamWriter(tempFileName)
            sw.Write(sb.ToString())
        End Using

        sb.Clear()

        For row As Integer = 0 To lViewCompare.Items.Count - 1
            For column As Integer = 1 To lViewCompare.Items(row).SubItems.Count - 1
                Try
                    If lViewCompare.Items(row).SubItems(column).Text = "" Then
                        sb.Append(" ||")
                    Else
                        sb.Append(lViewCompare.Items(row).SubItems(column).Text + "||")
                    End If
                Catch ex As Exception

                End Try

            Next
            sb.AppendLine()
        Next

        Using sw As New StreamWriter(tempFileNameB)
            sw.Write(sb.ToString())
        End Using

        sb.Clear()


        Dim leftFile As DiffList_TextFile = Nothing
        Dim rightFile As DiffList_TextFile = Nothing
        leftFile = New DiffList_TextFile(tempFileName)
        rightFile = New DiffList_TextFile(tempFileNameB)
        ' Both lists now hold their lines, so the temp files are no longer needed.
        File.Delete(tempFileName)
        File.Delete(tempFileNameB)
        Try

            Dim de As New DiffEngine
            ' _level sets how finely ProcessDiff compares lines; DiffReport then holds the result
            ' spans that ShowDiffCalcResults walks in order.
            de.ProcessDiff(leftFile, rightFile, _level)

            Dim DiffLines As ArrayList = de.DiffReport

            ' Both lists are emptied only after the diff succeeds; an exception before this leaves
            ' them as they were and shows the message with its stack trace.
            Me.lvSource.Items.Clear()
            Me.lvCompare.Items.Clear()

            ShowDiffCalcResults(leftFile, rightFile, DiffLines)


        Catch ex As Exception
            Dim message As String = String.Format("{0}{1}{1}***STACK***{1}{2}", ex.Message, Environment.NewLine, ex.StackTrace)

            MessageBox.Show(message, "Compare Error")
        End Try
    End Sub

    ''' <summary>
    ''' Turns the diff spans into paired rows, one row in each list per line, so both lists stay the
    ''' same length and row n lines up in each. Deleted source lines are green on the left beside a
    ''' red blank, added lines are a grey blank beside red, replaced lines are green beside red, and
    ''' unchanged lines are white on both sides. Each non-white pair's zero-based index goes into
    ''' differences.
    ''' </summary>
    Private Sub ShowDiffCalcResults(source As DifferenceEngine.DiffList_TextFile, destination As DifferenceEngine.DiffList_TextFile, ByVal DiffLines As ArrayList)
        Dim subs As Integer = 1
        differences.Clear()

        Dim lightGreen As Color = Color.FromArgb(142, 238, 142)
        Dim lightRed As Color = Color.FromArgb(255, 145, 145)

        Dim text() As String

        Me.lvSource.BeginUpdate()
        Me.lvCompare.BeginUpdate()
        For Each dl As DifferenceEngine.DiffResultSpan In DiffLines


            Select Case dl.Status

                Case DifferenceEngine.DiffResultSpanStatus.DeleteSource

                    For i As Integer = 0 To dl.Length - 1
                        Dim lvSourceItem As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(subs.ToString())
                        Dim lvCompareItem As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(subs.ToString())

                        lvSourceItem.BackColor = lightGreen
                        ' Only the source line is read for a deleted span; there is no destination
                        ' line to show.
                        text = CType(source.GetByIndex(dl.SourceIndex + i), DifferenceEngine.TextLine).Line.Split(New [String]() {"||"}, StringSplitOptions.RemoveEmptyEntries)

                        lvSourceItem.SubItems.AddRange(text)
                        lvCompareItem.BackColor = lightRed

                        ' The single empty subitem makes this a placeholder row that
                        ' RenumberSubtitles will leave unnumbered.
                        lvCompareItem.SubItems.Add("")

                        Me.lvSource.Items.Add(lvSourceItem)
                        Me.lvCompare.Items.Add(lvCompareItem)

                        ' subs starts at 1 and counts pairs, so subs - 1 is the zero-based index
                        ' of the pair just added.
                        differences.Add(subs - 1)
                        subs = subs + 1
                    Next


                Case DifferenceEngine.DiffResultSpanStatus.NoChange
                    For i As Integer = 0 To dl.Length - 1
                        Dim lvSourceItem As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(subs.ToString())
                        Dim lvCompareItem As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(subs.ToString())

                        lvSourceItem.BackColor = Color.White
                        text = CType(source.GetByIndex(dl.SourceIndex + i), DifferenceEngine.TextLine).Line.Split(New [String]() {"||"}, StringSplitOptions.RemoveEmptyEntries)
                        lvSourceItem.SubItems.AddRange(text)

                        lvCompareItem.BackColor = Color.White

                        text = CType(destination.GetByIndex(dl.DestIndex + i), DifferenceEngine.TextLine).Line.Split(New [String]() {"||"}, StringSplitOptions.RemoveEmptyEntries)
                        lvCompareItem.SubItems.AddRange(text)

                        Me.lvSource.Items.Add(lvSourceItem)
                        Me.lvCompare.Items.Add(lvCompareItem)

                        subs = subs + 1
                    Next
                Case DifferenceEngine.DiffResultSpanStatus.AddDestination
                    For i As Integer = 0 To dl.Length - 1
                        Dim lvSourceItem As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(subs.ToString())
                        Dim lvCompareItem As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(subs.ToString())

                        ' Light grey marks the side where the line is missing.
                        lvSourceItem.BackColor = Color.FromArgb(230, 230, 230)
                        lvSourceItem.SubItems.Add("")

                        lvCompareItem.BackColor = lightRed
                        text = CType(destination.GetByIndex(dl.DestIndex + i), DifferenceEngine.TextLine).Line.Split(New [String]() {"||"}, StringSplitOptions.RemoveEmptyEntries)

                        lvCompareItem.SubItems.AddRange(text)

                        Me.lvSource.Items.Add(lvSourceItem)
                        Me.lvCompare.Items.Add(lvCompareItem)

                        differences.Add(subs - 1)
                        subs = subs + 1
                    Next


                Case DifferenceEngine.DiffResultSpanStatus.Replace
                    For i As Integer = 0 To dl.Length - 1
                        Dim lvSourceItem As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(subs.ToString())
                        Dim lvCompareItem As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(subs.ToString())

                        lvSourceItem.BackColor = lightGreen

                        text = CType(source.GetByIndex(dl.SourceIndex + i), DifferenceEngine.TextLine).Line.Split(New [String]() {"||"}, StringSplitOptions.RemoveEmptyEntries)
                        lvSourceItem.SubItems.AddRange(text)

                        lvCompareItem.BackColor = lightRed

                        text = CType(destination.GetByIndex(dl.DestIndex + i), DifferenceEngine.TextLine).Line.Split(New [String]() {"||"}, StringSplitOptions.RemoveEmptyEntries)
                        lvCompareItem.SubItems.AddRange(text)


                        Me.lvSource.Items.Add(lvSourceItem)
                        Me.lvCompare.Items.Add(lvCompareItem)

                        differences.Add(subs - 1)
                        subs = subs + 1
                    Next


            End Select
        Next
        ' Renumbering after all rows are in skips the placeholders, so real subtitles keep
        ' consecutive numbers.
        RenumberSubtitles(lvSource)
        RenumberSubtitles(lvCompare)
        Me.lvSource.EndUpdate()
        Me.lvCompare.EndUpdate()

        Dim differencesString As String
        If (differences.Count = 1) Then
            differencesString = " subtitle is different"
        Else
            differencesString = " subtitles different"
        End If

        ' Three differing pairs read 3 subtitles different under the file name.
        LabelInfo.Text = m_fileName + vbNewLine + CStr(differences.Count) + differencesString


    End Sub

    ''' <summary>
    ''' Numbers rows from 1 but gives rows whose columns 1 to 3 are blank an empty number and leaves
    ''' them out of the count, so rows real, blank, real become 1, blank, 2.
    ''' </summary>
    Private Sub RenumberSubtitles(ByVal lView As ListView)
        Dim minus As Integer
        For index As Integer = 0 To lView.Items.Count - 1
            If Not SubItemsAreEmpty(lView, index) Then
                ' minus counts the blank rows seen so far and starts at 0, the default of an
                ' Integer.
                lView.Items(index).Text = CStr(index + 1 - minus)

            Else
                lView.Items(index).Text = ""
                minus += 1

            End If
        Next
    End Sub

    ' Check if subItems 1-3 for line all contain empty strings
    Private Function SubItemsAreEmpty(ByVal lView As ListView, ByVal index As Integer) As Boolean
        ' A row with fewer than four subitems, such as a diff placeholder holding only the number
        ' and one empty cell, throws on the missing index and is counted as empty.
        Try
            If lView.Items(index).SubItems(1).Text.Trim = "" AndAlso _
                lView.Items(index).SubItems(2).Text.Trim = "" AndAlso _
                lView.Items(index).SubItems(3).Text.Trim = "" Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Sets every column from index 4 on to width 0 to hide it or 80 to show it, in both lists,
    ''' counting columns from lvSource.
    ''' </summary>
    Private Sub ShowHideAttributes(ByVal hide As Boolean)
        Dim width As Integer
        If hide Then
            width = 0
        Else
            width = 80
        End If
        For i As Integer = 4 To lvSource.Columns.Count - 1
            lvSource.Columns(i).Width = width
            lvCompare.Columns(i).Width = width
        Next
    End Sub

#End Region

#Region "show/hide subtitle"

    Private Sub SplitLV_Resize(sender As Object, e As EventArgs) Handles SplitLV.Resize
        ' Keeps the splitter at half the width; CInt rounds half to even, so a width of 801 gives
        ' 400.
        SplitLV.SplitterDistance = CInt(SplitLV.Width / 2)
    End Sub

    Private Sub btnSplitCollapse_Click(sender As Object, e As EventArgs) Handles btnSplitCollapse.Click
        SplitLV.Panel1Collapsed = Not SplitLV.Panel1Collapsed
    End Sub

#End Region

#Region "open/import"
    Private Sub btnOpen_ButtonClick(sender As Object, e As EventArgs) Handles btnOpen.ButtonClick
        ShowOpenDialogue()
    End Sub

    Private Sub btnImportCurrentFileTool_Click(sender As Object, e As EventArgs) Handles btnImportCurrentFileTool.Click
        Dim fileTool As String = Path.GetTempFileName()
        ' Only the unique temp name is reused, with a .sptx extension. The .tmp file made by
        ' GetTempFileName is removed, and this method does not create the .sptx file.
        File.Delete(fileTool)
        ' A temp name such as tmp1.tmp becomes tmp1.sptx in the same folder.
        fileTool = Path.GetDirectoryName(fileTool) + "\" + Path.GetFileNameWithoutExtension(fileTool) + ".sptx"

        RaiseEvent ImportCurrentFileRequest(fileTool)
    End Sub

#End Region

#Region "sync"

    Dim m_Sync As Boolean
    Private Sub btnSync_Click(sender As Object, e As EventArgs) Handles btnSync.Click
        ' The check is toggled by hand; lvCompare_ItemSelectionChanged raises ItemSelectionChanged
        ' only while it is checked.
        btnSync.Checked = Not btnSync.Checked
    End Sub

#End Region

#Region "enable/disable buttons"

    ''' <summary>
    ''' Undoes DisableToolbarButtons for the tools that need a loaded file; the difference buttons
    ''' wait for EnableButtonsAfterCompare.
    ''' </summary>
    Private Sub EnableButtonsAfterOpen()
        btnCompare.Enabled = True
        btnTools.Enabled = True
        btnFullRowSelect.Enabled = True
        btnShowAllColumns.Enabled = True
        btnSync.Enabled = True
        txtFind.Enabled = True
        btnFind.Enabled = True
    End Sub

    Private Sub EnableButtonsAfterCompare()
        ' Runs when Compare is clicked, before any result exists; Compare itself disables the two
        ' difference buttons again if it finds none.
        btnLastDifference.Enabled = True
        btnNextDifference.Enabled = True
        btnShowDifferences.Enabled = True
        btnSplitCollapse.Enabled = True
    End Sub

#End Region
End Class
