Imports System.ComponentModel
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

''' <summary>
''' What both controls offer a VB6 host: registration, OLE colours, focus and validation, and the
''' properties and events of an ActiveX control.
''' </summary>
Public Class HostTests

    ''' <summary>
    ''' Each call makes new instances, one of each control, so a test that disposes them does not
    ''' affect the next test.
    ''' </summary>
    Private Shared Function BothControls() As UserControl()
        Return {New SceneDetect.SceneDetect, New InteropTest.InteropCopyThings}
    End Function

    ''' <summary>
    ''' Calls the type's method that carries attribute, as the regasm stand-in does.
    ''' </summary>
    Private Shared Sub CallComFunction(ByVal t As Type, ByVal attribute As Type)
        ' Single throws unless exactly one static method of the type carries the attribute, so a
        ' missing or duplicated registration function fails the test.
        t.GetMethods(BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public).Single(Function(m) m.IsDefined(attribute, False)).Invoke(Nothing, New Object() {t})
    End Sub

    <Fact>
    Public Sub RegistrationWritesAndRemovesTheActiveXKeys()
        For Each t As Type In {GetType(SceneDetect.SceneDetect), GetType(InteropTest.InteropCopyThings)}
            Dim classKey As String = "CLSID\" & t.GUID.ToString("B")

            CallComFunction(t, GetType(ComRegisterFunctionAttribute))
            Using key As RegistryKey = Registry.ClassesRoot.OpenSubKey(classKey)
                Assert.NotNull(key.OpenSubKey("Control"))
                ' These expected values mirror what ComRegistration writes. The version value is
                ' the assembly version's major and minor parts, so both control assemblies must be
                ' at 1.0.
                Assert.Equal("131457", key.OpenSubKey("MiscStatus").GetValue(""))
                Assert.Equal(New Guid(t.Assembly.GetCustomAttribute(Of GuidAttribute)().Value).ToString("B"), key.OpenSubKey("TypeLib").GetValue(""))
                Assert.Equal("1.0", key.OpenSubKey("Version").GetValue(""))
            End Using

            CallComFunction(t, GetType(ComUnregisterFunctionAttribute))
            ' The class key disappears only when unregistering leaves it with no subkeys and no
            ' values.
            Assert.Null(Registry.ClassesRoot.OpenSubKey(classKey))
            ' A second unregister finds no class key and must return without throwing.
            CallComFunction(t, GetType(ComUnregisterFunctionAttribute))
        Next
    End Sub

    <Fact>
    Public Sub OleColoursRoundTripThroughTheColourProperties()
        ' Declaring the variable as Object makes the colour properties late-bound, because the two
        ' controls share no type that declares them.
        For Each control As Object In BothControls()
            ShowOnForm(control)
            ' OLE colours are &H00BBGGRR, so &HFF is pure red and &HFF0000 is pure blue.
            control.BackgroundColor = &HFF
            ' ToArgb compares only the channels, since a Color built from RGB does not equal one
            ' that carries a name.
            Assert.Equal(Color.FromArgb(255, 0, 0).ToArgb(), control.BackColor.ToArgb())
            Assert.Equal(&HFF, control.BackgroundColor)

            control.ForegroundColor = &HFF0000
            Assert.Equal(Color.FromArgb(0, 0, 255).ToArgb(), control.ForeColor.ToArgb())
            Assert.Equal(&HFF0000, control.ForegroundColor)

            ' &H8000000F is system colour 15, which the helper table maps to KnownColor.Control.
            ' It must read back as the same OLE system value, not as its RGB.
            control.BackgroundColor = &H8000000F
            Assert.Equal(SystemColors.Control, control.BackColor)
            Assert.Equal(&H8000000F, control.BackgroundColor)
            ' The control sits on the form from ShowOnForm, so disposing that form also disposes
            ' the control.
            control.FindForm().Dispose()
        Next
    End Sub

    ''' <summary>
    ''' Focus moves to a form of its own, as it leaves for the host's other windows, so that no
    ''' Windows Forms container around the control tracks it.
    ''' </summary>
    Private Shared Sub MoveFocusAway(ByVal control As UserControl, ByVal whenGone As Func(Of Boolean))
        ' Both forms are disposed when the Using block ends, even if the assertion fails.
        Using form As Form = ShowOnForm(control), elsewhere As Form = ShowOnForm(New TextBox)
            ' For InteropCopyThings, focus starts in its lvCompare child, so focus leaves from
            ' inside the control rather than from the control itself.
            Dim inside As Control = If(TypeOf control Is InteropTest.InteropCopyThings, DirectCast(control, InteropTest.InteropCopyThings).lvCompare, control)
            form.Activate()
            inside.Focus()
            ' Pumping lets the activation and focus messages arrive before focus is moved away.
            Application.DoEvents()

            ' The TextBox is the only control on the other form.
            elsewhere.Controls(0).Focus()

            ' Leave and validation run from a posted call, so messages are pumped for up to five
            ' seconds. The control's name shows which control failed.
            Assert.True(WaitFor(whenGone, 5), control.Name)
        End Using
    End Sub

    <Fact>
    Public Sub FocusLeavingAControlRaisesLeaveAndValidation()
        For Each control As UserControl In BothControls()
            Dim raised As New List(Of String)
            AddHandler control.Leave, Sub() raised.Add("Leave")
            AddHandler control.Validating, Sub() raised.Add("Validating")
            AddHandler control.Validated, Sub() raised.Add("Validated")

            MoveFocusAway(control, Function() raised.Contains("Validated"))

            ' Closing the forms afterwards moves focus again.
            Assert.Equal({"Leave", "Validating", "Validated"}, raised.Take(3))
        Next
    End Sub

    <Fact>
    Public Sub ACancelledValidationPutsFocusBack()
        Dim control As New InteropTest.InteropCopyThings
        Dim validated As Boolean = False
        ' Every validation is cancelled, so focus should never be allowed to stay away.
        AddHandler control.Validating, Sub(sender As Object, e As CancelEventArgs) e.Cancel = True
        AddHandler control.Validated, Sub() validated = True

        ' The test passes once focus is back inside the control after moving to the TextBox.
        MoveFocusAway(control, Function() control.ContainsFocus)

        Assert.False(validated)
    End Sub

    <Fact>
    Public Sub ABackgroundImageIsRefusedWithAMessage()
        For Each control As UserControl In BothControls()
            ' Exactly one modal message box must appear, and the helper's timer answers it with
            ' OK.
            Assert.Equal(1, AnsweringMessageBoxes(DialogResult.OK, Sub() control.BackgroundImage = New Bitmap(4, 4)))
            ' After the box is answered, the image must not have been kept.
            Assert.Null(control.BackgroundImage)
            control.Dispose()
        Next
    End Sub

    <Fact>
    Public Sub ClicksReachTheHost()
        For Each control As Object In BothControls()
            Dim raised As New List(Of String)
            ' Each control class declares its own Click and DblClick, so AddHandler needs a cast
            ' to each type.
            If TypeOf control Is SceneDetect.SceneDetect Then
                AddHandler DirectCast(control, SceneDetect.SceneDetect).Click, Sub() raised.Add("Click")
                AddHandler DirectCast(control, SceneDetect.SceneDetect).DblClick, Sub() raised.Add("DblClick")
            Else
                AddHandler DirectCast(control, InteropTest.InteropCopyThings).Click, Sub() raised.Add("Click")
                AddHandler DirectCast(control, InteropTest.InteropCopyThings).DblClick, Sub() raised.Add("DblClick")
            End If

            ' OnClick and OnDoubleClick are the protected methods on Control, and the host must
            ' see them as Click and then DblClick.
            Raise(control, "OnClick", EventArgs.Empty)
            Raise(control, "OnDoubleClick", EventArgs.Empty)

            Assert.Equal({"Click", "DblClick"}, raised)
            control.Dispose()
        Next
    End Sub

End Class
