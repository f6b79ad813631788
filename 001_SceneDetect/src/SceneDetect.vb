Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports System.ComponentModel
Imports System.Text

Imports NReco.VideoConverter
Imports System.Text.RegularExpressions

<ComClass(SceneDetect.ClassId, SceneDetect.InterfaceId, SceneDetect.EventsId)> _
Partial Public Class SceneDetect
    Inherits System.Windows.Forms.UserControl

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "45655982-d74f-4d62-bfd5-e9b793d0b94b"
    Public Const InterfaceId As String = "83d498f1-9353-4fb0-ada1-1429f8d5199b"
    Public Const EventsId As String = "13325db5-8783-4b51-9bd3-e424bf81da99"

#End Region

#Region "ComRegistration"
    ''' <summary>
    ''' The COM registration method. This can be done with Regasm.exe, 
    ''' but automating this simple task saves time and is less
    ''' error prone.
    ''' </summary>
    <Global.System.Runtime.InteropServices.ComRegisterFunction(), Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Private Shared Sub Register(ByVal t As Type)
        ComRegistration.RegisterControl(t)
    End Sub
    ''' <summary>
    ''' The COM unregistration method. 
    ''' </summary>
    <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never), Global.System.Runtime.InteropServices.ComUnregisterFunction()> Private Shared Sub Unregister(ByVal t As Type)
        ComRegistration.UnregisterControl(t)
    End Sub
#End Region

    'these are the events raised by the control to the vb6 host
    'they are exported through the default event interface
    Public Shadows Event Click()
    Public Event DblClick()
    Public Event LogError(ByVal errorText As String)
    Public Event DetectionStarted()
    ''' <summary>
    ''' fileName is the path of the .scd file written beside the video.
    ''' </summary>
    Public Event DetectionFinished(ByVal fileName As String)
    Public Event Cancel()
    Public Event BlackDetectCancel()
    Public Event BlackDetectStarted()
    ''' <summary>
    ''' resultsFrames and resultsMediaTime are parallel: entry i of each holds "start end" for the
    ''' same black range, in frames and in seconds.
    ''' </summary>
    Public Event BlackDetectFinished(ByVal failed As Boolean, ByRef resultsFrames() As String, ByRef resultsMediaTime() As String)
    Public Event BlackDetectFinishedFile(ByVal fileName As String)
    Public Event LogReceived(ByVal theText As String)
    Public Event CreateAudioFileFullLogReceived(ByVal data As String)
    Public Event CreateAudioFileLogReceived(ByVal data As String)
    Public Event CreateAudioFileStarted()
    Public Event CreateAudioFileFinished(ByVal outputWaveFile As String)
    Public Event ConvertProgress(ByVal percent As Integer)
    Public Event WAVConvertLogReceived(ByVal data As String)
    Public Event WAVConvertFinished(ByVal fileOut As String)

    ''' <summary>
    ''' Stubs to maintain API compatibility to a Microsoft sample.
    ''' </summary>
    Private Sub InteropUserControl_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Click
        RaiseEvent Click()
    End Sub
    ''' <summary>
    ''' Stubs to maintain API compatibility to a Microsoft sample.
    ''' </summary>
    Private Sub InteropUserControl_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles Me.DoubleClick
        RaiseEvent DblClick()
    End Sub

    ''' <summary>
    ''' This allows you to set the state of visibility (whether the user sees or hides the control). This is useful if you want an Interop UserControl to be invisible to the end user at runtime.
    ''' </summary>
    ''' <value>Set to true to show the control at runtime, false to invisible to the user and be able to toggle the Visible property at runtime.</value>
    ''' <returns>The visibility state.</returns>
    ''' <remarks>
    ''' <para>This can be useful if you would like to show some controls to the user after a specific event. For example invisible at form load but visible after the user clicks a button.</para>
    ''' <para>To change this value in VB6 use UserControlName.Visible = True</para>
    '''  </remarks>
    Public Overloads Property Visible() As Boolean
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal value As Boolean)
            MyBase.Visible = value
        End Set
    End Property


    ''' <summary>
    ''' This allows you to set the state of Enabled (Whether the user may interact with the control or not).
    ''' </summary>
    ''' <value>Set to true to allow interaction.</value>
    ''' <returns>True if the user can interact with the control.</returns>
    ''' <remarks>
    ''' <para>To change this value in VB6 use UserControlName.Enabled = True</para>
    ''' </remarks>
    Public Overloads Property Enabled() As Boolean
        Get
            Return MyBase.Enabled
        End Get
        Set(ByVal value As Boolean)
            MyBase.Enabled = value
        End Set
    End Property
    ''' <summary>
    ''' This returns an ActiveX compatible color signed integer from the actual forecolor property of the base class.
    ''' </summary>
    ''' <value>This value must be an ActiveX compatible color signed integer.</value>
    ''' <returns>This value will be an ActiveX compatible color signed integer.</returns>
    ''' <remarks>
    ''' <para>To change this value in VB6 use UserControlName.ForeColor = <![CDATA[&]]>HFFFFFF</para></remarks>
    Public Property ForegroundColor() As Integer
        Get
            Return ActiveXControlHelpers.GetOleColorFromColor(MyBase.ForeColor)
        End Get
        Set(ByVal value As Integer)
            MyBase.ForeColor = ActiveXControlHelpers.GetColorFromOleColor(value)
        End Set
    End Property

    ''' <summary>
    ''' This returns an ActiveX compatible color signed integer from the actual backcolor property of the base class.
    ''' </summary>
    ''' <value>This value must be an ActiveX compatible color signed integer.</value>
    ''' <returns>This value will be an ActiveX compatible color signed integer.</returns>
    ''' <remarks>
    ''' <para>To change this value in VB6 use UserControlName.BackColor = <![CDATA[&]]>HFFFFFF</para>
    ''' </remarks>
    Public Property BackgroundColor() As Integer
        Get
            Return ActiveXControlHelpers.GetOleColorFromColor(MyBase.BackColor)
        End Get
        Set(ByVal value As Integer)
            MyBase.BackColor = ActiveXControlHelpers.GetColorFromOleColor(value)
        End Set
    End Property

#Region "Proxy Overloads"
    ''' <summary>
    ''' Hide the BackgroundImage property so we can override it and show a message if someone tries to show a bitmap on it.
    ''' </summary>
    ''' <value>Always Nothing</value>
    ''' <returns>Always Nothing</returns>
    Public Overrides Property BackgroundImage() As System.Drawing.Image
        Get
            Return Nothing
        End Get
        Set(ByVal value As System.Drawing.Image)
            If Not (value Is Nothing) Then
                MsgBox("Setting the background image of an Interop UserControl is not supported, please use a PictureBox instead.", MsgBoxStyle.Information)
            End If
            ' The base image is always cleared, so the getter's Nothing matches the real state.
            MyBase.BackgroundImage = Nothing
        End Set
    End Property

    ''' <summary>
    ''' Hide the Refresh method temporarily.
    ''' </summary>
    Public Overrides Sub Refresh()
        MyBase.Refresh()
    End Sub
#End Region

    ''' <summary>
    ''' Our UserControl idiom.
    ''' </summary>
    Private Sub UserControl_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus
        ActiveXControlHelpers.HandleFocus(Me)
    End Sub

    Public Sub New()

        MyBase.New()

        'This call is required by the designer.
        InitializeComponent()

        ' This is a shared setting, so it turns off the cross-thread check for every control in
        ' the process.
        Control.CheckForIllegalCrossThreadCalls = False

        'Add any initialization after the InitializeComponent() call.
        OnCreateControl()
    End Sub

    ''' <summary>
    ''' Our UserControl idiom.
    ''' </summary>
    <System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.LinkDemand, Flags:=System.Security.Permissions.SecurityPermissionFlag.UnmanagedCode)> _
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Const WM_SETFOCUS As Integer = &H7
        Const WM_PARENTNOTIFY As Integer = &H210
        Const WM_DESTROY As Integer = &H2
        Const WM_LBUTTONDOWN As Integer = &H201
        Const WM_RBUTTONDOWN As Integer = &H204

        Select Case m.Msg
            Case WM_SETFOCUS
                OnEnter(New EventArgs)
            Case WM_PARENTNOTIFY
                ' A mouse press on a child control reaches this control as WM_PARENTNOTIFY.
                ' Raising Enter here lets the host see the control gain focus when focus was not
                ' already inside it.
                If m.WParam.ToInt32 = WM_LBUTTONDOWN OrElse m.WParam.ToInt32 = WM_RBUTTONDOWN Then
                    If Not ContainsFocus Then OnEnter(New EventArgs)
                End If
            Case WM_DESTROY
                ' When the host destroys the window, the control disposes itself, and the checks
                ' keep it from disposing twice.
                If Not Me.IsDisposed AndAlso Not Me.Disposing Then Dispose()
        End Select
        MyBase.WndProc(m)
    End Sub

#Region "Control Events Wire Up"

    ''' <summary>
    ''' This is where we setup the handlers for any methods that were added into the control.
    ''' </summary>
    ''' <param name="sender">The sender object</param>
    ''' <param name="e">The event args</param>
    Private Sub InteropUserControl_ControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlAdded
        ActiveXControlHelpers.WireUpHandlers(e.Control, AddressOf ValidationHandler)
    End Sub


    ''' <summary>
    ''' Raises the leave and validation events of the control for its child controls.
    ''' </summary>
    ''' <param name="sender">The control</param>
    ''' <param name="e">The event</param>
    Friend Sub ValidationHandler(ByVal sender As Object, ByVal e As EventArgs)
        ' Runs when a child loses focus. Leave and validation fire only when focus has left the
        ' whole control, and a cancelled Validating puts focus back on the active child.
        If ContainsFocus Then Exit Sub
        OnLeave(e)
        If CausesValidation Then
            Dim ea As New CancelEventArgs
            OnValidating(ea)
            If ea.Cancel AndAlso ActiveControl IsNot Nothing Then
                ActiveControl.Focus()
            Else
                OnValidated(e)
            End If
        End If
    End Sub

#End Region


#Region "Detect Scene Changes"

    Private WithEvents ffMpeg As FFMpegConverter
    Private taskFindShotCuts As Task
    Private WithEvents ffMpegBlackDetect As FFMpegConverter
    Private taskBlackDetect As Task
    ''' <summary>
    ''' videoFile and frameRate are shared with black detection. Starting one detection while the
    ''' other runs changes where the other saves its file and how it turns seconds into frames.
    ''' </summary>
    Private videoFile As String
    Private cuts As List(Of String)
    Private cutsPTS As List(Of String)
    Private totalFrames As Integer
    Private threshold As String = "0.2"
    Private usePTS As Boolean
    Private frameRate As Single
    Private d As String
    Private pix_th As String

    Private sbFrames As New StringBuilder
    Private sbMediaTime As New StringBuilder

    Public Sub StartDetection(ByVal fileName As String, ByVal frames As Integer, ByVal sensitivity As String, Optional ByVal UsePTSTime As Boolean = False, Optional ByVal framerateIn As Single = 25)

        videoFile = SafePath(fileName)
        totalFrames = frames
        ' Only digits, dot and minus pass through. A Nothing or empty sensitivity gives an empty
        ' threshold in the command.
        threshold = SafeNumber(sensitivity)
        usePTS = UsePTSTime
        frameRate = framerateIn

        ' frames should be at least the highest frame ffmpeg reports. A larger pBar.Value makes
        ' the progress update throw, which ends in LogError, though the cut has already been
        ' added.
        pBar.Maximum = frames
        pBar.Value = 0
        pBar.Visible = True
        Label1.Visible = True

        ' Assigning a new converter to a WithEvents field detaches the handler from the old one.
        ' Log lines still coming from a stopped run then no longer reach the cut lists.
        If ffMpeg IsNot Nothing Then
            ffMpeg.Stop()
            ffMpeg = Nothing
        End If

        ' FFMpegConverter.FFMpegToolPath is used to set path to the ffmpeg.exe
        ffMpeg = New FFMpegConverter
        ffMpeg.FFMpegToolPath = Path.GetTempPath

        cuts = New List(Of String)
        cutsPTS = New List(Of String)

        RaiseEvent DetectionStarted()

        ' start the task on a separate thread
        taskFindShotCuts = New Task(AddressOf FindShotCuts, TaskCreationOptions.LongRunning)
        taskFindShotCuts.Start()

    End Sub

    Private Sub FindShotCuts()

        ' The backslash escapes the comma, so ffmpeg reads it as part of the gt() expression and
        ' not as a filter separator. The handler depends on the debug-level "-> select:1" lines.
        ffMpeg.Invoke("-i """ & videoFile & """ -vf select=""gt(scene\," & threshold & ")"" -vsync 2 -f null NUL -loglevel debug")

    End Sub

    ' keeps only the characters of a number, so that a value cannot add options to the ffmpeg command line
    Private Shared Function SafeNumber(ByVal value As String) As String
        Return Regex.Replace(If(value, ""), "[^0-9.\-]", "")
    End Function

    ' removes quotes, so that a file name cannot leave its quoted ffmpeg argument
    Private Shared Function SafePath(ByVal value As String) As String
        Return If(value, "").Replace("""", "")
    End Function

    Private Sub ffMpeg_LogReceived(ByVal sender As Object, ByVal e As NReco.VideoConverter.FFMpegLogEventArgs) Handles ffMpeg.LogReceived

        ' log to list, and write to file when we receive some sort of completion indication
        cutsPTS.Add(e.Data)

        Try
            If e.Data.Contains("-> select:1") Then
                Dim sData As String() = e.Data.Split(New String() {" "}, StringSplitOptions.RemoveEmptyEntries)
                ' The fourth space-separated part is expected as "n:" followed by the frame
                ' number. For example, "n:123.000000" loses two characters and its decimals and
                ' gives 123.
                If sData.Length > 3 Then
                    ' pick the frame number from the fourth part of the string
                    Dim sClipFrame = sData(3).Substring(2).Split(New String() {"."}, StringSplitOptions.RemoveEmptyEntries)
                    If sClipFrame.Length > 0 Then
                        ' The String to Integer conversion throws on anything that is not numeric,
                        ' and the Catch below passes that to LogError.
                        Dim clipFrame As Integer = sClipFrame(0)
                        cuts.Add(clipFrame)

                        ' call the progress
                        Me.Invoke(Sub()
                                      Label1.Text = "Found cut at frame " & clipFrame & " (click to cancel)"
                                      pBar.Value = clipFrame
                                  End Sub)

                    End If
                End If
            ElseIf e.Data.Contains("No more output streams to write to, finishing") Then

                ' Indicate that the final frame count has been found, and clean up
                Me.Invoke(Sub()
                              Label1.Text = ""
                              pBar.Value = 0
                              pBar.Visible = False
                          End Sub)

                ' Runs on the converter's log thread, after the progress display has been reset.
                SaveShotCuts()

            End If
        Catch ex As Exception
            RaiseEvent LogError(ex.Message)
        End Try

    End Sub

    Private Sub SaveShotCuts()

        Try

            ' The .scd file is a flat sequence of 4-byte little-endian integers, one frame number
            ' per cut. FileMode.Create replaces any earlier file.
            If Not usePTS Then
                Using bw As New BinaryWriter(File.Open(videoFile & ".scd", FileMode.Create))
                    For Each clip In cuts
                        ' Only entries of 1 to 11 characters are written.
                        If clip.Length > 0 AndAlso clip.Length < 12 Then
                            bw.Write(CInt(clip))
                        End If
                    Next
                End Using
            Else
                Using bw As New BinaryWriter(File.Open(videoFile & ".scd", FileMode.Create))
                    For Each clip In cutsPTS

                        ' Example log output: [Parsed_showinfo_2 @ 0000000002145040] n:6 pts:55000 pts_time:0.6875 pos:8457449 fmt:yuv420p sar:16/9 s:1280x720 i:P iskey:0 type:P checksum:4261E4B2 plane_checksum:[269EA7D0 B4F2CE47 591ABC17] mean:[53 132 143] stdev:[24.6 3.2 2.9]
                        If clip.Contains("-> select:1") Then
                            ' The second piece starts right after the first "t:" in the line,
                            ' which on a select line is the frame time in seconds.
                            Dim sData As String() = clip.Split(New String() {"t:"}, StringSplitOptions.RemoveEmptyEntries)
                            If sData.Length > 1 Then
                                Dim clipTime As String() = sData(1).Split(New String() {" "}, StringSplitOptions.RemoveEmptyEntries)
                                ' ffmpeg prints times with a dot, hence the invariant culture.
                                Dim pts_Time As Single = Convert.ToSingle(clipTime(0), CultureInfo.InvariantCulture)
                                ' Assigning a Single to an Integer rounds to the nearest value,
                                ' with halves going to even. At 25 fps, t:4.92 gives 123 and
                                ' 0.6875 gives 17.
                                Dim frameNumberFromPTS_Time As Integer = pts_Time * frameRate
                                bw.Write(frameNumberFromPTS_Time)
                            End If
                        End If
                    Next
                End Using
            End If

            ' DetectionFinished is raised on the UI thread through Invoke. LogError in the Catch
            ' is raised on the log thread.
            Me.Invoke(Sub()
                          RaiseEvent DetectionFinished(videoFile & ".scd")
                      End Sub)

        Catch ex As Exception
            RaiseEvent LogError(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' The label text invites a click during scene detection, and the click stops ffmpeg and resets
    ''' the display. Invoke called from the UI thread runs the reset at once.
    ''' </summary>
    Private Sub Label1_Click(sender As Object, e As EventArgs) Handles Label1.Click

        If ffMpeg IsNot Nothing Then
            ffMpeg.Stop()
            Me.Invoke(Sub()
                          Label1.Text = ""
                          pBar.Value = 0
                          pBar.Visible = False
                      End Sub)

            RaiseEvent Cancel()

        End If

    End Sub

#End Region


#Region "Black Scene Detection"

    Public Sub StartBlackDetection(ByVal fileName As String, ByVal d As String, ByVal pix_th As String, ByVal videoLengthFrames As Integer, Optional ByVal framerateIn As Single = 25)

        videoFile = SafePath(fileName)
        frameRate = framerateIn
        Me.d = SafeNumber(d)
        Me.pix_th = SafeNumber(pix_th)

        pBar.Value = 0
        pBar.Maximum = videoLengthFrames
        pBar.Visible = True
        Label1.Visible = True

        If ffMpegBlackDetect IsNot Nothing Then
            ffMpegBlackDetect.Stop()
            ffMpegBlackDetect = Nothing
        End If

        ' FFMpegConverter.FFMpegToolPath is used to set path to the ffmpeg.exe
        ffMpegBlackDetect = New FFMpegConverter
        ffMpegBlackDetect.FFMpegToolPath = Path.GetTempPath

        sbFrames = New StringBuilder
        sbMediaTime = New StringBuilder

        Label1.Text = "Detecting black frames (Esc to cancel)"

        ' start the task on a separate thread
        taskBlackDetect = New Task(AddressOf BlackDetect, TaskCreationOptions.LongRunning)
        taskBlackDetect.Start()

    End Sub

    Private Sub BlackDetect()

        ' d is the minimum black duration in seconds and pix_th the pixel threshold of the
        ' blackdetect filter. -an skips audio, and the debug level is needed for the per-frame
        ' picture_black_ratio lines used for progress.
        Dim cmd = "-i """ & videoFile & """ -vf blackdetect=d=" & d & ":pix_th=" & pix_th & " -an -f null NUL -loglevel debug"

        ffMpegBlackDetect.Invoke(cmd)

    End Sub

    Private Sub ffMpegBlackDetect_LogReceived(ByVal sender As Object, ByVal e As NReco.VideoConverter.FFMpegLogEventArgs) Handles ffMpegBlackDetect.LogReceived

        ' Example:
        '   [blackdetect @ 0000000002318020] black_start:10.04 black_end:14 black_duration:3.96 
        '     Parsed_showinfo_0 @ 02317c40] n:1249 pts:277166 pts_time:11.132 pos:93337416 fmt:yuv420p 
        '         sar:16/9 [Parsed_blackdetect_1 @ 02311ee0] blackdetect: black_end:810.22 black_duration:3.16

        If e.Data.Contains("black_start") Then
            ' The part after the first "]" is expected to hold black_start, black_end and
            ' black_duration in that order. The first and second fields give the start and end
            ' times.
            Dim sData As String() = e.Data.Split(New Char() {"]"c}, StringSplitOptions.RemoveEmptyEntries)
            Dim sContents As String() = sData(1).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            Dim sTimeStart As String() = sContents(0).Split(New Char() {":"c}, StringSplitOptions.RemoveEmptyEntries)
            Dim sTimeEnd As String() = sContents(1).Split(New Char() {":"c}, StringSplitOptions.RemoveEmptyEntries)
            ' At 25 fps, black_start:10.04 and black_end:14 give frames 251 and 350. sbMediaTime
            ' gets "10.04 14" and sbFrames gets "251 350".
            Dim frameStart As Integer = Convert.ToSingle(sTimeStart(1), CultureInfo.InvariantCulture) * frameRate
            Dim frameEnd As Integer = Convert.ToSingle(sTimeEnd(1), CultureInfo.InvariantCulture) * frameRate
            sbMediaTime.AppendLine(sTimeStart(1) & " " & sTimeEnd(1))
            sbFrames.AppendLine(frameStart.ToString & " " & frameEnd.ToString)
        End If

        ' Detect progress
        If e.Data.Contains("[Parsed_blackdetect_") AndAlso e.Data.Contains("picture_black_ratio") Then
            Try
                ' The first field after "]" is expected as "frame:N", so sFrame(1) is the frame
                ' number shown as progress. Any error here is ignored, including a value above
                ' pBar.Maximum.
                Dim sData As String() = e.Data.Split(New Char() {"]"c}, StringSplitOptions.RemoveEmptyEntries)
                If sData.Length > 0 Then
                    Dim sContents As String() = sData(1).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                    If sContents.Length > 0 Then
                        Dim sFrame As String() = sContents(0).Split(New Char() {":"c}, StringSplitOptions.RemoveEmptyEntries)
                        If sFrame.Length > 0 Then
                            Me.Invoke(Sub()
                                          pBar.Value = CInt(sFrame(1))
                                      End Sub)
                        End If
                    End If
                End If
            Catch
            End Try
        End If

        If e.Data.Contains("No more output streams to write to, finishing") Then

            ' Indicate that the final frame count has been found, and clean up
            Me.Invoke(Sub()
                          Label1.Text = ""
                          pBar.Value = 0
                          pBar.Visible = False
                      End Sub)

            SaveBlackFrames()

        End If

    End Sub

    Private Sub SaveBlackFrames()

        ' A one-element array whose only entry is Nothing, passed as both result arrays whenever
        ' failed is True.
        Dim noResults(0) As String

        Try

            ' With no black ranges, no .black.txt is written and an older file beside the video
            ' stays as it was. The host then gets failed = True, just as when writing fails.
            If (sbFrames.Length > 0) Then

                Dim saveFile As String = videoFile & ".black.txt"

                Using sw As New StreamWriter(saveFile, False)
                    ' One "start end" line in seconds per range, without a trailing line break.
                    sw.Write(sbMediaTime.ToString.TrimEnd(ControlChars.CrLf.ToCharArray))
                End Using

                Me.Invoke(Sub()
                              RaiseEvent BlackDetectFinished(False, sbFrames.ToString.Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries), sbMediaTime.ToString.Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries))
                          End Sub)

            Else
                Me.Invoke(Sub()
                              RaiseEvent BlackDetectFinished(True, noResults, noResults)
                          End Sub)
            End If

        Catch ex As Exception
            Me.Invoke(Sub()
                          RaiseEvent BlackDetectFinished(True, noResults, noResults)
                      End Sub)
        End Try

    End Sub

    ''' <summary>
    ''' Cancels a running black frame detection and resets the progress display
    ''' </summary>
    Public Sub CancelBlackDetect()

        If ffMpegBlackDetect IsNot Nothing Then
            Me.Invoke(Sub()
                          Label1.Text = ""
                          pBar.Value = 0
                          pBar.Visible = False
                      End Sub)
            ffMpegBlackDetect.Stop()
        End If

    End Sub

#End Region

#Region "Convert OGG to WAV 16 bit"

    Private WithEvents ffMpegWAVConvert As FFMpegConverter
    Private taskConvertWAVto16Bits As Task
    Private m_WAVFileIn As String
    Private m_WAVFileOut As String

    Public Sub ConvertWAVTo16bits(ByVal filename As String)

        m_WAVFileIn = SafePath(filename)
        ' The output name is fixed and each call deletes the previous result first, so the host
        ' must take conversion.wav before the next call.
        m_WAVFileOut = Path.GetTempPath & "conversion.wav"

        If File.Exists(m_WAVFileOut) Then
            File.Delete(m_WAVFileOut)
        End If

        Try
            If ffMpegWAVConvert IsNot Nothing Then
                ffMpegWAVConvert.Stop()
                ' Any failure while stopping the old converter is ignored, so a new run can still
                ' start.
                ffMpegWAVConvert.Abort()
                ffMpegWAVConvert = Nothing
            End If

        Catch ex As Exception
            ' swallow
        End Try

        ffMpegWAVConvert = New FFMpegConverter
        ffMpegWAVConvert.FFMpegToolPath = Path.GetTempPath

        ' run it as a background task
        taskConvertWAVto16Bits = New Task(AddressOf WAVTo16bits, TaskCreationOptions.LongRunning)
        taskConvertWAVto16Bits.Start()

    End Sub

    Private Sub WAVTo16bits()

        ' convert to 16 bit
        Dim cmd = ""
        ' Always 16-bit little-endian PCM at 44100 Hz, whatever the input format.
        cmd = "-i """ & m_WAVFileIn & """ -acodec pcm_s16le -ar 44100 """ & m_WAVFileOut & """"
        ffMpegWAVConvert.Invoke(cmd)

    End Sub

    Private Sub ffMpegWAVConvert_LogReceived(ByVal sender As Object, ByVal e As NReco.VideoConverter.FFMpegLogEventArgs) Handles ffMpegWAVConvert.LogReceived

        Try
            ' Progress lines look like "size=     512kB time=00:00:03.00 bitrate=...", and the
            ' third part gives "00:00:03.00". The final statistics line starting with "video:"
            ' marks the end. WAVConvertFinished is raised on the log thread, not through Invoke.
            If e.Data.StartsWith("size=") Then
                Dim sData = e.Data.Split(New String() {" "}, StringSplitOptions.RemoveEmptyEntries)
                If sData.Length > 2 Then
                    If sData(2).StartsWith("time") Then
                        Dim sData2 = sData(2).Split(New String() {"="}, StringSplitOptions.RemoveEmptyEntries)
                        If sData2.Length > 1 Then
                            Me.Invoke(Sub()
                                          RaiseEvent WAVConvertLogReceived("Converting WAV file... " & sData2(1))
                                      End Sub)
                        End If
                    End If
                End If
            ElseIf e.Data.StartsWith("video:") AndAlso e.Data.Contains("muxing overhead:") Then
                ' conversion has finished; call finished event
                RaiseEvent WAVConvertFinished(m_WAVFileOut)
            End If
        Catch
        End Try

    End Sub

#End Region

#Region "Extract audio"

    Private WithEvents ffMpegAudio As FFMpegConverter
    Private taskCreateAudioFile As Task
    Private m_lowPass As Integer
    Private m_highPass As Integer
    Private m_bandReject As Boolean
    Private m_extractFormat As Integer
    ''' <summary>
    ''' Tracks which pass of a two-pass run comes next. The log handler sets it False after the
    ''' first pass and back to True after the second; CreateAudioFile sets it True for new input.
    ''' </summary>
    Private m_firstRun As Boolean = True
    Private m_TwoPassRun As Boolean = True
    Private m_noFrequencyChange As Boolean       ' If we just want to extract audio range
    Private m_inputVideoFile As String
    Private m_outputWaveFile As String = Path.GetTempPath & "output.wav"
    Private m_outputWaveFile2 As String

    Public Sub CreateAudioFile(ByVal filename As String, ByVal lowPass As Integer, ByVal highPass As Integer, ByVal bandReject As Boolean, ByVal extractFormat As Integer, Optional ByVal TwoPassRun As Boolean = True, Optional ByVal noFrequencyChange As Boolean = False)

        pBar.Visible = False
        ' During audio extraction, progress reaches the host only through events, and the label
        ' and bar stay hidden until a detection shows them again.
        Label1.Visible = False

        ' Only the second pass reads the first pass's output; any other file starts a new run with
        ' its first pass, also after a second pass that did not finish.
        If filename <> m_outputWaveFile Then m_firstRun = True
        m_lowPass = lowPass
        m_highPass = highPass
        m_bandReject = bandReject
        m_inputVideoFile = SafePath(filename)
        m_extractFormat = extractFormat
        m_TwoPassRun = TwoPassRun
        m_noFrequencyChange = noFrequencyChange

        ' Extraction without a frequency change always runs in one pass, whatever TwoPassRun says.
        If noFrequencyChange Then m_TwoPassRun = False

        ' Format 0 means MP3 and any other value means WAV.
        If m_extractFormat = 0 Then
            m_outputWaveFile = Path.GetTempPath & "output.mp3"
            m_outputWaveFile2 = Path.GetTempPath & "output2.mp3"
        Else
            m_outputWaveFile = Path.GetTempPath & "output.wav"
            m_outputWaveFile2 = Path.GetTempPath & "output2.wav"
        End If

        ' Both outputs are deleted only before the first pass. The second pass reads output.mp3 or
        ' output.wav as its input, so clearing it then would remove the data it is about to
        ' filter.
        If (m_TwoPassRun AndAlso m_firstRun) Then

            If (File.Exists(m_outputWaveFile)) Then
                Try
                    File.Delete(m_outputWaveFile)
                Catch ex As Exception

                End Try
            End If

            If (File.Exists(m_outputWaveFile2)) Then
                Try
                    File.Delete(m_outputWaveFile2)
                Catch ex As Exception

                End Try
            End If

        End If

        Try
            If ffMpegAudio IsNot Nothing Then
                ffMpegAudio.Stop()
                ffMpegAudio.Abort()
                ffMpegAudio = Nothing
            End If

        Catch ex As Exception
            ' swallow
        End Try

        ffMpegAudio = New FFMpegConverter
        ffMpegAudio.FFMpegToolPath = Path.GetTempPath

        RaiseEvent CreateAudioFileStarted()

        ' run it as a background task
        taskCreateAudioFile = New Task(AddressOf DoAudio, TaskCreationOptions.LongRunning)
        taskCreateAudioFile.Start()

    End Sub

    Private Sub DoAudio()

        ' -af "highpass=f=1000, lowpass=f=3000"
        Dim outputOptions As String = ""
        Dim outputCodec As String = " -acodec pcm_s16le "

        If m_extractFormat = 0 Then
            ' With no codec option, ffmpeg chooses the encoder from the .mp3 extension.
            outputCodec = " "
        Else
            outputCodec = " -acodec pcm_s16le "
        End If

        ' With highPass 1000 and lowPass 3000, the first reject band sits at 500 Hz and is 500 Hz
        ' wide. The others sit at 3900, 4800, 5700 and 6600 Hz, each 900 Hz wide. highPass * 0.5
        ' can have a fraction, such as 500.5, hence the invariant culture.
        If m_bandReject Then
            ' one band reject at half the high pass frequency, then four 900 Hz wide band rejects above the low pass frequency
            outputOptions = ", bandreject=f=" & (m_highPass * 0.5).ToString(CultureInfo.InvariantCulture) & ":width_type=h:width=" & (m_highPass * 0.5).ToString(CultureInfo.InvariantCulture) & ", bandreject=f=" & (m_lowPass + 900).ToString & ":width_type=h:width=900, bandreject=f=" & (m_lowPass + 1800).ToString & ":width_type=h:width=900, bandreject=f=" & (m_lowPass + 2700).ToString & ":width_type=h:width=900, bandreject=f=" & (m_lowPass + 3600).ToString & ":width_type=h:width=900"
        End If

        Dim cmd = ""
        ' Both passes apply the same filter chain. The first reads the input video and writes
        ' m_outputWaveFile; the second reads that file and writes m_outputWaveFile2.
        If m_TwoPassRun Then
            ' pass 1 / 2
            cmd = "-i """ & If(m_firstRun, m_inputVideoFile, m_outputWaveFile) & """ -vn -af ""highpass=f=" & m_highPass.ToString & ", lowpass=f=" & m_lowPass.ToString & outputOptions & """" & outputCodec & """" & If(m_firstRun, m_outputWaveFile, m_outputWaveFile2) & """ -loglevel debug"
        ElseIf Not m_noFrequencyChange Then
            ' 1 pass
            cmd = "-i """ & m_inputVideoFile & """ -vn -af ""highpass=f=" & m_highPass.ToString & ", lowpass=f=" & m_lowPass.ToString & outputOptions & """" & outputCodec & """" & m_outputWaveFile & """"
        ElseIf (m_noFrequencyChange) Then
            ' The audio is extracted unchanged, without the filters.
            cmd = "-i """ & m_inputVideoFile & """ -vn" & outputCodec & """" & m_outputWaveFile & """"
        End If

        ' In one pass the old output is removed here. For two passes, CreateAudioFile has already
        ' done so before the first pass.
        If (Not m_TwoPassRun AndAlso File.Exists(m_outputWaveFile)) Then
            Try
                File.Delete(m_outputWaveFile)
            Catch ex As Exception

            End Try
        End If

        ffMpegAudio.Invoke(cmd)

    End Sub

    Private Sub ffMpegAudio_LogReceived(ByVal sender As Object, ByVal e As NReco.VideoConverter.FFMpegLogEventArgs) Handles ffMpegAudio.LogReceived

        Try

            ' Parsed like the WAV progress lines, but labelled by pass.
            If e.Data.StartsWith("size=") Then
                Dim sData = e.Data.Split(New String() {" "}, StringSplitOptions.RemoveEmptyEntries)
                If sData.Length > 2 Then
                    If sData(2).StartsWith("time") Then
                        Dim sData2 = sData(2).Split(New String() {"="}, StringSplitOptions.RemoveEmptyEntries)
                        If sData2.Length > 1 Then
                            Me.Invoke(Sub()
                                          If m_TwoPassRun Then
                                              RaiseEvent CreateAudioFileLogReceived(If(m_firstRun, "(first pass) ", "(second pass) ") & sData2(1))
                                          Else
                                              RaiseEvent CreateAudioFileLogReceived("single pass " & sData2(1))
                                          End If
                                      End Sub)
                        End If
                    End If
                End If
            ElseIf e.Data.StartsWith("video:") AndAlso e.Data.Contains("muxing overhead:") Then
                Me.Invoke(Sub()
                              Label1.Visible = False
                              If m_TwoPassRun Then
                                  If m_firstRun Then
                                      ' m_firstRun must be False before this call, so that
                                      ' CreateAudioFile skips the deletion and DoAudio reads
                                      ' m_outputWaveFile and writes m_outputWaveFile2. The second
                                      ' pass starts inside Invoke, so it runs on the UI thread.
                                      m_firstRun = False
                                      CreateAudioFile(m_outputWaveFile, m_lowPass, m_highPass, m_bandReject, m_extractFormat, True, False)
                                  Else
                                      RaiseEvent CreateAudioFileFinished(m_outputWaveFile2)
                                      ' Reset so the next call starts again with a first pass.
                                      m_firstRun = True
                                  End If
                              Else
                                  RaiseEvent CreateAudioFileFinished(m_outputWaveFile)
                              End If
                          End Sub)
            End If

        Catch ex As Exception
            ' Errors here only go to the console, and the host gets no event.
            Console.WriteLine(ex.Message)
        End Try

    End Sub

#End Region

End Class
