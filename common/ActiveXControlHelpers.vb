Imports System.Reflection

''' <summary>
''' Colour conversion and focus plumbing that let a VB6 host use a .NET UserControl.
''' </summary>
Friend Module ActiveXControlHelpers

    ' The system colours by their Windows index (COLOR_SCROLLBAR is 0); index 25 is unused.
    Private ReadOnly SystemColorByIndex() As KnownColor = {
        KnownColor.ScrollBar, KnownColor.Desktop, KnownColor.ActiveCaption, KnownColor.InactiveCaption, KnownColor.Menu,
        KnownColor.Window, KnownColor.WindowFrame, KnownColor.MenuText, KnownColor.WindowText, KnownColor.ActiveCaptionText,
        KnownColor.ActiveBorder, KnownColor.InactiveBorder, KnownColor.AppWorkspace, KnownColor.Highlight, KnownColor.HighlightText,
        KnownColor.Control, KnownColor.ControlDark, KnownColor.GrayText, KnownColor.ControlText, KnownColor.InactiveCaptionText,
        KnownColor.ControlLightLight, KnownColor.ControlDarkDark, KnownColor.ControlLight, KnownColor.InfoText, KnownColor.Info,
        0, KnownColor.HotTrack, KnownColor.GradientActiveCaption, KnownColor.GradientInactiveCaption, KnownColor.MenuHighlight,
        KnownColor.MenuBar}

    ''' <summary>
    ''' An OLE colour is &amp;H00BBGGRR, or &amp;H800000nn for system colour nn.
    ''' </summary>
    Friend Function GetOleColorFromColor(ByVal inColor As Color) As Integer
        Dim index As Integer = Array.IndexOf(SystemColorByIndex, inColor.ToKnownColor())
        If inColor.IsSystemColor AndAlso index >= 0 Then Return &H80000000 Or index
        Return ColorTranslator.ToOle(inColor)
    End Function

    Friend Function GetColorFromOleColor(ByVal oleColor As Integer) As Color
        Dim index As Integer = oleColor And &HFF
        If (oleColor And &HFF000000) = &H80000000 AndAlso index < SystemColorByIndex.Length Then Return Color.FromKnownColor(SystemColorByIndex(index))
        Return ColorTranslator.FromOle(oleColor)
    End Function

    ''' <summary>
    ''' Attaches handler to the LostFocus of ctl and of every control inside it.
    ''' </summary>
    Friend Sub WireUpHandlers(ByVal ctl As Control, ByVal handler As EventHandler)
        AddHandler ctl.LostFocus, handler
        For Each child As Control In ctl.Controls
            WireUpHandlers(child, handler)
        Next
    End Sub

    ''' <summary>
    ''' Called when the user control itself loses focus. Once focus has settled, the control's own
    ''' ValidationHandler raises Leave and validation if focus is no longer inside it.
    ''' </summary>
    Friend Sub HandleFocus(ByVal uc As UserControl)
        Dim handler As MethodInfo = uc.GetType().GetMethod("ValidationHandler", BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
        uc.BeginInvoke(Sub() handler.Invoke(uc, New Object() {uc, EventArgs.Empty}))
    End Sub

End Module
