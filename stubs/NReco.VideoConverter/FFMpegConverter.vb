' Stand-in for the NReco.VideoConverter package, which no registry here serves. It holds only the
' members SceneDetect calls and hands the work on to the ffmpeg program (Debian's ffmpeg).
Imports System.IO
Imports System.Text

''' <summary>
''' One line that ffmpeg wrote to its error output.
''' </summary>
Public Class FFMpegLogEventArgs
    Inherits EventArgs

    Public ReadOnly Property Data As String

    Public Sub New(ByVal data As String)
        Me.Data = data
    End Sub
End Class

''' <summary>
''' Runs ffmpeg with an argument string and raises LogReceived for every line of its error output.
''' </summary>
Public Class FFMpegConverter

    Private m_process As Process

    ''' <summary>
    ''' The folder searched first for an ffmpeg program; the ffmpeg on the PATH serves otherwise.
    ''' </summary>
    Public Property FFMpegToolPath As String

    Public Event LogReceived As EventHandler(Of FFMpegLogEventArgs)

    ''' <summary>
    ''' Runs ffmpeg on the calling thread and returns once it has ended. Lines end at CR or LF, since
    ''' ffmpeg ends its progress lines with CR alone.
    ''' </summary>
    Public Sub Invoke(ByVal arguments As String)
        Dim program As String = Path.Combine(If(FFMpegToolPath, ""), "ffmpeg")
        If Not File.Exists(program) Then program = "ffmpeg"

        ' Standard input is ffmpeg's own pipe, so it never waits at a prompt and Stop can send q.
        Dim info As New ProcessStartInfo(program, arguments) With {
            .UseShellExecute = False,
            .RedirectStandardInput = True,
            .RedirectStandardError = True,
            .CreateNoWindow = True}

        Dim p As Process = Process.Start(info)
        m_process = p
        Dim line As New StringBuilder
        Dim c As Integer = p.StandardError.Read()
        While c >= 0
            If c = 13 OrElse c = 10 Then
                If line.Length > 0 Then RaiseEvent LogReceived(Me, New FFMpegLogEventArgs(line.ToString))
                line.Clear()
            Else
                line.Append(ChrW(c))
            End If
            c = p.StandardError.Read()
        End While
        If line.Length > 0 Then RaiseEvent LogReceived(Me, New FFMpegLogEventArgs(line.ToString))
        p.WaitForExit()
        p.Dispose()
    End Sub

    ''' <summary>
    ''' Asks a running ffmpeg to finish, as pressing q does.
    ''' </summary>
    Public Sub [Stop]()
        Try
            If m_process IsNot Nothing AndAlso Not m_process.HasExited Then
                m_process.StandardInput.Write("q")
                m_process.StandardInput.Flush()
            End If
        Catch ex As Exception
            ' ffmpeg ended in the meantime
        End Try
    End Sub

    ''' <summary>
    ''' Ends a running ffmpeg at once.
    ''' </summary>
    Public Sub Abort()
        Try
            If m_process IsNot Nothing AndAlso Not m_process.HasExited Then m_process.Kill()
        Catch ex As Exception
            ' ffmpeg ended in the meantime
        End Try
    End Sub

End Class
