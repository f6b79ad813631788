Imports System.Reflection

''' <summary>
''' Colour conversion and focus plumbing that let a VB6 host use a .NET UserControl.
''' </summary>
Friend Module ActiveXControlHelpers

    ''' <summary>
    ''' An OLE colour is &amp;H00BBGGRR, or &amp;H800000nn for system colour nn.
    ''' </summary>
    Friend Function GetOleColorFromColor(ByVal inColor As Color) As Integer
        Return ColorTranslator.ToOle(inColor)
    End Function

    Friend Function GetColorFromOleColor(ByVal oleColor As Integer) As Color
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
