' Runs MainForm inside the test process on its own STA thread, clicking its buttons and answering
' the dialogs they open from Windows Forms timers. WhenShown polls Application.OpenForms for the
' next visible form. ClickAndChoose chains two such watchers: one fills in and accepts the file
' dialog, and a second, armed by the first, reads and closes any message box that follows. Each
' test copies control values out inside OnUiThread and asserts on them only after that thread has
' joined. Saved output is read back with FlmReaderCore and FlmReaderCoreTests.Find.
Imports System.Drawing
Imports System.Threading
Imports System.Windows.Forms
Imports SceneReblocker

''' <summary>
''' Drives Scene ReBlocker's MainForm under a display: its own buttons are clicked, and the real
''' Open, Save and message dialogs are answered from a Timer while they are shown.
''' </summary>
Public Class MainFormTests
    ''' <summary>
    ''' Windows Forms dialogs need a single-threaded apartment, so body runs on a new STA thread,
    ''' and Join blocks the test until that thread ends.
    ''' </summary>
    Private Shared Sub OnUiThread(ByVal body As Action)
        Dim failure As Exception = Nothing
        Dim t As New Thread(Sub()
                                Try
                                    body()
                                Catch ex As Exception
                                    ' An exception left unhandled on this thread would end the
                                    ' process rather than fail the test, so it is kept here and
                                    ' rethrown on the calling thread, with the original as inner
                                    ' exception.
                                    failure = ex
                                End Try
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        t.Join()
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub

    ''' <summary>Calls answer with the first form other than owner that shows.</summary>
    Private Shared Function WhenShown(ByVal owner As Form, ByVal answer As Action(Of Form)) As System.Windows.Forms.Timer
        ' A Forms timer ticks on the thread that created it, and only while that thread pumps
        ' messages, so answers run while a modal dialog or message loop is open.
        Dim timer As New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       ' With owner Nothing, any visible form matches.
                                       If f IsNot owner AndAlso f.Visible Then
                                           ' Stopping before answer runs keeps a tick that fires
                                           ' while answer shows another modal form from answering
                                           ' a second time.
                                           timer.Stop()
                                           answer(f)
                                           Return
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Return timer
    End Function

    Private Shared Function Ctl(Of T As Control)(ByVal form As Form, ByVal name As String) As T
        ' Searches child controls at any depth and takes the first match; a name with no match
        ' throws an index error.
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>
    ''' Clicks button, types fileName into the file dialog that opens and accepts it. Returns the
    ''' text of a message box shown afterwards, or Nothing.
    ''' </summary>
    Private Shared Function ClickAndChoose(ByVal form As Form, ByVal button As String, ByVal fileName As String) As String
        Dim message As String = Nothing
        Dim messageWatch As System.Windows.Forms.Timer = Nothing
        WhenShown(form, Sub(dialog)
                            ' The exact-type check skips ComboBox subclasses, and the DropDown
                            ' style picks the editable name box.
                            Dim nameBox = dialog.Controls.OfType(Of ComboBox).First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown)
                            nameBox.Text = fileName
                            ' Armed before accepting, because the accept click may show a modal
                            ' message box at once, and this watcher must already be ticking to
                            ' answer it.
                            messageWatch = WhenShown(form, Sub(box)
                                                               ' Message boxes expose no public text, so every
                                                               ' private instance String field is read by
                                                               ' reflection and joined with spaces; non-string
                                                               ' fields add empty pieces.
                                                               message = String.Join(" ", box.GetType().GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Select(Function(fi) TryCast(fi.GetValue(box), String)))
                                                               box.Close()
                                                           End Sub)
                            CType(dialog.AcceptButton, Button).PerformClick()
                        End Sub)
        ' PerformClick returns only after the button's handler finishes, by which time the timers
        ' have answered the dialog and any message box.
        Ctl(Of Button)(form, button).PerformClick()
        ' Stops the message watcher when no message box appeared, so it cannot close a later form;
        ' message is then still Nothing.
        messageWatch.Dispose()
        Return message
    End Function

    <Fact>
    Public Sub Start_OpensTheMainWindowWithItsSixTabs()
        Dim tabs As String() = Nothing
        Dim transposeNote As String = Nothing
        OnUiThread(Sub()
                       WhenShown(Nothing, Sub(f)
                                              tabs = Ctl(Of TabControl)(f, "TabControl1").TabPages.Cast(Of TabPage).Select(Function(p) p.Text).ToArray
                                              transposeNote = Ctl(Of Label)(f, "Label10").Text
                                              f.Close()
                                          End Sub)
                       ' Runs the program's entry point with no arguments; the watcher, owned by
                       ' no form, answers the first window shown and closes it so that this call
                       ' can return.
                       GetType(MainForm).Assembly.EntryPoint.Invoke(Nothing, {New String() {}})
                   End Sub)
        Assert.Equal({"Scene File", "Details", "Transpose", "Z Height", "Rotation", "Flip"}, tabs)
        Assert.Contains("X and Y", transposeNote)
    End Sub

    <Fact>
    Public Sub Load_ShowsTheSceneDetailsAndEnablesSave()
        Dim details As String = Nothing, status As String = Nothing, message As String = Nothing
        Dim saveEnabled As Boolean
        Dim centreX As Decimal() = Nothing, centreY As Decimal() = Nothing
        OnUiThread(Sub()
                       Dim form As New MainForm
                       form.Show()
                       ' A Nothing result means the load showed no message box.
                       message = ClickAndChoose(form, "Button1", SceneBuilder.Sample().Save())
                       details = Ctl(Of TextBox)(form, "txtDetails").Text
                       status = Ctl(Of Label)(form, "lblStatus").Text
                       saveEnabled = Ctl(Of Button)(form, "btnGo").Enabled
                       Dim ctrX = Ctl(Of NumericUpDown)(form, "numCtrX"), ctrY = Ctl(Of NumericUpDown)(form, "numCtrY")
                       ' The centre spinners' limits are expected to match the scene's X and Y
                       ' extents, as given in the Min and Max lines of the details.
                       centreX = {ctrX.Minimum, ctrX.Maximum}
                       centreY = {ctrY.Minimum, ctrY.Maximum}
                       form.Close()
                   End Sub)
        Assert.Null(message)
        For Each line In {"Stunts & Effects Scene", "12 Sections", "Extras (1)" & vbNewLine & vbTab & "Bob" & vbNewLine,
                          "Animations (1)", "Props (1)", "Actors (1)", "Cameras (1)", "FX (1)",
                          "Min X: 0", "Max X: 4", "Min Y: -1", "Max Y: 3", "Min Z: 0", "Max Z: 1"}
            Assert.Contains(line, details)
        Next
        Assert.StartsWith("File Loaded. 12 Sections Read.", status)
        Assert.True(saveEnabled)
        Assert.Equal({0D, 4D}, centreX)
        Assert.Equal({-1D, 3D}, centreY)
    End Sub

    ''' <summary>Moved by (10, -5), turned 90 degrees about (2, 1), then mirrored in X.</summary>
    Private Shared Function Moved(ByVal x As Single, ByVal y As Single) As PointF
        ' Worked example for Moved(2, 3): the move gives (12, -2), so dx = 10 and dy = -3 relative
        ' to the centre; turning gives (2 - dy, 1 + dx) = (5, 11), and mirroring negates X to give
        ' (-5, 11).
        Dim dx As Single = x + 10 - 2, dy As Single = y - 5 - 1
        Return New PointF(-(2 - dy), 1 + dx)
    End Function

    Private Shared Sub AssertPoint(ByVal expected As PointF, ByVal z As Single, ByVal s As Section, ByVal first As Integer)
        ' Elements first, first + 1 and first + 2 hold X, Y and Z, compared to three decimal
        ' places.
        Assert.Equal(expected.X, CSng(s.Item(first).Value), 3)
        Assert.Equal(expected.Y, CSng(s.Item(first + 1).Value), 3)
        Assert.Equal(z, CSng(s.Item(first + 2).Value), 3)
    End Sub

    <Fact>
    Public Sub SaveTransposed_WritesEveryPointMovedTurnedAndFlipped()
        Dim outPath As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".flm")
        Dim details As String = Nothing, status As String = Nothing, message As String = Nothing
        OnUiThread(Sub()
                       Dim form As New MainForm
                       form.Show()
                       Dim scene = SceneBuilder.Sample()
                       ' Text positions are in thousandths, so the first v3 is (1, 2, 0.5) in
                       ' scene units; the v3 after "to" must be left unchanged.
                       scene.Texts(1) = "pos v3(1000,2000,500) to v3(7,8,9)" & vbNullChar
                       ClickAndChoose(form, "Button1", scene.Save())
                       Ctl(Of NumericUpDown)(form, "numX").Value = 10
                       Ctl(Of NumericUpDown)(form, "numY").Value = -5
                       ' Z is only shifted, so every expected Z below is the original plus 2.
                       Ctl(Of NumericUpDown)(form, "numZ").Value = 2
                       Ctl(Of NumericUpDown)(form, "numRot").Value = 90
                       Ctl(Of NumericUpDown)(form, "numCtrX").Value = 2
                       Ctl(Of NumericUpDown)(form, "numCtrY").Value = 1
                       Ctl(Of CheckBox)(form, "chkFlipX").Checked = True
                       message = ClickAndChoose(form, "btnGo", outPath)
                       details = Ctl(Of TextBox)(form, "txtDetails").Text
                       status = Ctl(Of Label)(form, "lblStatus").Text
                       form.Close()
                   End Sub)
        Assert.Null(message)
        ' After the save, the form is back in its state with no file loaded.
        Assert.Equal("(no file loaded.)", details)
        Assert.Equal("Ready.", status)

        Dim flm As New FlmReaderCore
        flm.Read(outPath)
        ' Each expected heading is its original value plus pi/2, and the mirror in X leaves
        ' headings unchanged.
        Dim quarter As Single = CSng(Math.PI / 2)
        AssertPoint(Moved(2, 3), 3, FlmReaderCoreTests.Find(flm, "Animation"), 4)
        Assert.Equal(0.5F + quarter, CSng(FlmReaderCoreTests.Find(flm, "Animation").Item(7).Value), 3)
        AssertPoint(Moved(4, -1), 2, FlmReaderCoreTests.Find(flm, "Prop"), 10)
        Assert.Equal(0.25F + quarter, CSng(FlmReaderCoreTests.Find(flm, "Prop").Item(15).Value), 3)
        AssertPoint(Moved(1, 1), 2, FlmReaderCoreTests.Find(flm, "Actor"), 22)
        Assert.Equal(0F + quarter, CSng(FlmReaderCoreTests.Find(flm, "Actor").Item(25).Value), 3)
        ' The camera holds two points, (6, 2, 5) and (0, 0, 1), and both are moved the same way.
        AssertPoint(Moved(6, 2), 7, FlmReaderCoreTests.Find(flm, "Camera"), 19)
        AssertPoint(Moved(0, 0), 3, FlmReaderCoreTests.Find(flm, "Camera"), 22)
        AssertPoint(Moved(3, 3), 2, FlmReaderCoreTests.Find(flm, "FX"), 4)
        ' Worked example: Moved(1, 2) is (-6, 10) and Z is 0.5 + 2 = 2.5, written back in
        ' thousandths as v3(-6000,10000,2500).
        Assert.Equal("pos v3(-6000,10000,2500) to v3(7,8,9)" & vbNullChar, FlmReaderCoreTests.Find(flm, "TextElements").Item(1).Value)
    End Sub

    <Fact>
    Public Sub LoadAndSave_KeepAnFxTextWhoseOnlyV3IsItsNormal()
        Dim scene = SceneBuilder.Sample()
        ' An FX text whose only v3 follows "normal"; the test expects it to survive a load and a
        ' save unchanged.
        scene.Texts(1) = "dir, normal v3(0,0,1000)" & vbNullChar
        Dim outPath As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".flm")
        Dim messages As String() = Nothing
        OnUiThread(Sub()
                       Dim form As New MainForm
                       form.Show()
                       ' No spinner is set, so the save runs with the form's starting values, and
                       ' neither click may show a message box.
                       messages = {ClickAndChoose(form, "Button1", scene.Save()), ClickAndChoose(form, "btnGo", outPath)}
                       form.Close()
                   End Sub)
        Assert.Equal({Nothing, Nothing}, messages)
        Dim flm As New FlmReaderCore
        flm.Read(outPath)
        Assert.Equal(scene.Texts(1), FlmReaderCoreTests.Find(flm, "TextElements").Item(1).Value)
    End Sub

    <Fact>
    Public Sub Load_OfAFileThatIsNotASceneSaysItCannotOpenIt()
        Dim notScene As String = Path.GetTempFileName()
        ' A hundred zero bytes do not carry the magic number that a scene needs.
        File.WriteAllBytes(notScene, New Byte(99) {})
        Dim message As String = Nothing
        ' Starts True so that the False assertion reflects the button's real state.
        Dim saveEnabled As Boolean = True
        OnUiThread(Sub()
                       Dim form As New MainForm
                       form.Show()
                       message = ClickAndChoose(form, "Button1", notScene)
                       saveEnabled = Ctl(Of Button)(form, "btnGo").Enabled
                       form.Close()
                   End Sub)
        Assert.Contains("Cannot open file " & Path.GetFileName(notScene), message)
        Assert.False(saveEnabled)
    End Sub
End Class
