''' <summary>
''' LABELAPP's jobs through MyCommands, with stubs/ as the host.
''' </summary>
Public Class MyCommandsTests

    ''' <summary>
    ''' FILEDIA and OSMODE are set to 1 and 39 before Initialize runs, so any test that later
    ''' expects {1, 39} is checking that those values came back.
    ''' </summary>
    Private Function Loaded() As MyCommands
        Application.SetSystemVariable("FILEDIA", 1)
        Application.SetSystemVariable("OSMODE", 39)
        Loaded = New MyCommands
        Loaded.Initialize()
    End Function

    Private Function Settings() As Object()
        Return {Application.GetSystemVariable("FILEDIA"), Application.GetSystemVariable("OSMODE")}
    End Function

    ''' <summary>
    ''' STAOFF on a drawing of two points, each open dialog handed to answer; | ends a line.
    ''' </summary>
    Private Function StationOffset(answer As Action(Of System.Windows.Forms.Form), picks As String) As String
        HostApplicationServices.WorkingDatabase = New Database({"Alignment 2A4", "PointEntity 3B1 1 2 3", "PointEntity 3B2 4 5 6", "StationOffsetLabelStyle Standard", "StationOffsetLabelStyle Offset"})
        Dim commands As MyCommands = Loaded()
        Dim timer As New System.Windows.Forms.Timer With {.Enabled = True}
        ' A Forms timer ticks only while a message loop runs, and the modal dialog's ShowDialog
        ' supplies one. So the dialogs opened inside StationOffset get answered, and no thread is
        ' needed.
        AddHandler timer.Tick, Sub() System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form).Where(Function(form) form.Visible).ToList().ForEach(answer)
        Dim output As New IO.StringWriter
        ' Each "|" becomes a line end for the stubbed prompts. A trailing empty line gives
        ' GetEntity status None, which ends picking.
        Console.SetIn(New IO.StringReader(picks.Replace("|", vbLf)))
        Console.SetOut(output)
        commands.StationOffset()
        timer.Stop()
        ' Line feeds go back to "|" so the expected console text fits on one line.
        Return output.ToString().Replace(vbLf, "|")
    End Function

    Private Sub Answer(form As System.Windows.Forms.Form, button As String, Optional index As Integer = -1)
        ' The default index of -1 clears the selection, so OK is pressed with no style chosen.
        form.Controls.OfType(Of System.Windows.Forms.ListBox).Single().SelectedIndex = index
        form.Controls.OfType(Of System.Windows.Forms.Button).Single(Function(b) b.Text = button).PerformClick()
    End Sub

    <Test>
    Public Sub InitializeTurnsSettingsOffAndTerminatePutsThemBack()
        Dim commands As MyCommands = Loaded()
        Assert.That(Settings(), [Is].EqualTo({0, 0}))
        commands.Terminate()
        Assert.That(Settings(), [Is].EqualTo({1, 39}))
    End Sub

    <Test>
    Public Sub StationOffsetLabelsEachPointWithTheChosenStyle()
        Dim label As String = "(setq enal (list (handent ""2A4"") (list 7 8 9)))|(setq pt (list {0}))(setq enpt (list (handent ""{1}"") (list 1 1 0)))|(command ""ADDALIGNOFFXYLBL"" enal pt enpt"""")|Select a Cogopoint object or <exit>: "
        ' The picks run as follows. 3B1 is rejected as an alignment, then 2A4 is taken at 7 8 9.
        ' 3B1 and 3B2 are picked at 1 1 0, and the blank line exits. Each label uses the point's
        ' stored location (1 2 3 or 4 5 6) for pt and the picked point for enpt. Index 1 selects
        ' "Offset", the second style listed.
        Assert.That(StationOffset(Sub(form) Answer(form, "OK", 1), "3B1 0 0 0|2A4 7 8 9|3B1 1 1 0|3B2 1 1 0||"), Does.EndWith("not an alignment: Select an Alignment object or <exit>: Select a Cogopoint object or <exit>: " & String.Format(label, "1 2 3", "3B1") & String.Format(label, "4 5 6", "3B2")))
        ' The chosen style must end up in the label settings' StationOffsetLabelStyle value.
        Assert.That(New Civil3dConnect().ConnectCivDoc().Settings.AlignmentCommandsSettings.AddAlignOffXYLblSettings.StyleSettings.StationOffsetLabelStyle.Value, [Is].EqualTo("Offset"))
    End Sub

    <Test>
    Public Sub StationOffsetSendsNothingWithoutAStyleOrOnCancel()
        Dim messages As Integer
        ' Here LabelSelect gets OK with nothing selected. Any other form is counted and closed, so
        ' exactly one such message is expected and no command text.
        Dim sent As String = StationOffset(Sub(form) If TypeOf form Is LabelSelect Then Answer(form, "OK") Else messages += 1 : form.Close(), "")
        Assert.That({sent, messages}, [Is].EqualTo({"", 1}))
        Assert.That(StationOffset(Sub(form) Answer(form, "Cancel"), ""), [Is].Empty)
        ' Terminate is never called in this test, so this checks that FILEDIA and OSMODE are back
        ' to 1 and 39 after the no-style run and after Cancel.
        Assert.That(Settings(), [Is].EqualTo({1, 39}))
    End Sub

End Class
