''' <summary>
''' The window as the program shows it, driven through its controls; what reaches the MIDI device
''' stand-in is read from its log. Needs a display (xvfb-run).
''' </summary>
Public Class TestMMLTests
    Implements IDisposable

    Private ReadOnly Window As New Global.TestMML.TestMML()
    Private ReadOnly Folder As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString())).FullName

    Public Sub New()
        Window.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Window.Close()
    End Sub

    Private Function Find(Of T As Control)(Name As String) As T
        Return DirectCast(Window.Controls.Find(Name, True)(0), T)
    End Function

    ' Raises a label's event as the pointer or a click would: OnMouseEnter, OnMouseLeave, OnClick.
    Private Sub Raise(Target As Control, Handler As String)
        GetType(Control).GetMethod(Handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Target, {EventArgs.Empty})
    End Sub

    ' Fills the three boxes and ticks those that have a text.
    Private Sub Enter(ParamArray Texts() As String)
        For i As Integer = 0 To 2
            Find(Of RichTextBox)("rtfMML" & (i + 1)).Text = Texts(i)
            Find(Of CheckBox)("chkChannel" & (i + 1)).Checked = Texts(i) <> ""
        Next
    End Sub

    ' Clicks the button and answers each modal dialog that it opens, as a user would: a file
    ' dialog is given FileName and its Open or Save button, a message box is closed. Returns the
    ' texts of the message boxes shown. The click runs in the context that a WinForms program's
    ' thread has, so the player's BackgroundWorkers report back through the window's messages, as
    ' in the program, and not to the test runner, which would wait for them.
    Private Function ClickThrough(ButtonName As String, Optional FileName As String = "") As String
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Dim Shown As String = ""
        Dim Answer As New Timer With {.Interval = 200}
        AddHandler Answer.Tick,
            Sub()
                For Each Dialog As Form In Application.OpenForms.Cast(Of Form)().Where(Function(Open) Open IsNot Window).ToList()
                    Dim Message = Dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                    If Message IsNot Nothing Then
                        Shown &= Message.GetValue(Dialog)
                        Dialog.Close()
                    Else
                        Dialog.Controls.OfType(Of ComboBox)().First(Function(Box) Box.DropDownStyle = ComboBoxStyle.DropDown).Text = FileName
                        Dialog.Controls.OfType(Of Button)().First(Function(Box) Box.Text = "Open" OrElse Box.Text = "Save").PerformClick()
                    End If
                Next
            End Sub
        Answer.Start()
        Find(Of Button)(ButtonName).PerformClick()
        Answer.Dispose()
        Return Shown
    End Function

    <Fact>
    Public Sub Start_FillsTheSevenTabsWithBlueChordLabels_AndClosingClosesTheDevice()
        Dim Log As New DeviceLog()
        Dim Tabs = {"tabC", "tabD", "tabE", "tabF", "tabG", "tabA", "tabB"}.Select(Function(Name) Find(Of TabPage)(Name).Controls.OfType(Of Label)().Where(Function(Chord) Chord.Name = "").ToList()).ToList()
        Assert.Equal("MMLテスト", Window.Text)
        Assert.Equal({15, 30, 30, 30, 15, 30, 30}, Tabs.Select(Function(Tab) Tab.Count))
        Assert.Equal(Squid.MML.ChordName, Tabs.SelectMany(Function(Tab) Tab).Select(Function(Chord) Chord.Text))
        Assert.All(Tabs.SelectMany(Function(Tab) Tab), Sub(Chord) Assert.Equal(Color.Blue, Chord.BackColor))
        ' On tab D, D flat fills the first three columns and D the last three
        Assert.Equal({"Db", "Db", "Db", "D", "D", "D"}, Tabs(1).Take(6).Select(Function(Chord) Chord.Text.Substring(0, If(Chord.Text.StartsWith("Db"), 2, 1))))
        Window.Close()
        Assert.Equal({"CLOSE"}, Log.Wait(1).Select(Function(m) m.Msg))
    End Sub

    <Fact>
    Public Sub ChordLabel_TurnsRedUnderThePointer_AndAClickAppendsItsName()
        Dim Chord = Find(Of TabPage)("tabE").Controls.OfType(Of Label)().First()
        Raise(Chord, "OnMouseEnter")
        Assert.Equal(Color.Red, Chord.BackColor)
        Raise(Chord, "OnMouseLeave")
        Assert.Equal(Color.Blue, Chord.BackColor)
        Find(Of RadioButton)("radChordChannel2").Checked = True
        Find(Of RichTextBox)("rtfMML2").Text = "C"
        Raise(Chord, "OnClick")
        Assert.Equal("C[Eb]", Find(Of RichTextBox)("rtfMML2").Text)
    End Sub

    <Fact>
    Public Sub PlayMethod1_PlaysEachBoxOnItsChannel_AndShowsTheMessageOfAFaultyOne()
        Dim Log As New DeviceLog()
        Enter("C", "CT10C", "D")
        Assert.Equal("テンポの指定に間違いが有ります！", ClickThrough("btnPlay"))
        Dim Sent = Log.Wait(6).Select(Function(m) m.Msg).ToList()
        Assert.Contains("703C90", Sent)
        Assert.Contains("703E92", Sent)
        Assert.False(Sent.Any(Function(m) m(5) = "1"c))
    End Sub

    <Fact>
    Public Sub PlayMethod2_PacksTheCheckedBoxesFromChannel0()
        Dim Log As New DeviceLog()
        Enter("", "C", "D")
        Find(Of RadioButton)("radMethod2").Checked = True
        ClickThrough("btnPlay")
        Dim Sent = Log.Wait(6).Select(Function(m) m.Msg).ToList()
        Assert.Contains("703C90", Sent)
        Assert.Contains("703E91", Sent)
    End Sub

    <Fact>
    Public Sub PlayMethod3_PlaysTheBoxesOnChannels1_3_5()
        Dim Log As New DeviceLog()
        Enter("C", "D", "E")
        Find(Of RadioButton)("radMethod3").Checked = True
        ClickThrough("btnPlay")
        Dim Sent = Log.Wait(9).Select(Function(m) m.Msg).ToList()
        Assert.Contains("703C91", Sent)
        Assert.Contains("703E93", Sent)
        Assert.Contains("704095", Sent)
    End Sub

    <Fact>
    Public Sub Stop_EndsThePlay()
        Dim Log As New DeviceLog()
        Enter("T240L16" & New String("C"c, 100), "", "")
        ClickThrough("btnPlay")
        Threading.Thread.Sleep(300)
        Assert.Equal("", ClickThrough("btnStop"))
        Assert.InRange(Log.Wait(0).Count, 3, 30)
    End Sub

    <Fact>
    Public Sub Load_ReadsAnMmlOrTextFileIntoTheChosenBox_AndRefusesOtherKinds()
        Dim Song = IO.Path.Combine(Folder, "Song.MML")
        IO.File.WriteAllText(Song, "CDE")
        IO.File.WriteAllText(Song & ".doc", "EDC")
        Find(Of RadioButton)("radChannel2").Checked = True
        Assert.Equal("", ClickThrough("btnLoad", Song))
        Assert.Equal("CDE", Find(Of RichTextBox)("rtfMML2").Text)
        Assert.Equal("未対応のファイルです！", ClickThrough("btnLoad", Song & ".doc"))
        Assert.Equal("CDE", Find(Of RichTextBox)("rtfMML2").Text)
    End Sub

    <Fact>
    Public Sub Save_WritesTheChosenBoxToAnMmlOrTextFile_AndRefusesOtherKinds()
        Dim Song = IO.Path.Combine(Folder, "Song.txt")
        Enter("", "", "O4C")
        Find(Of RadioButton)("radChannel3").Checked = True
        Assert.Equal("", ClickThrough("btnSave", Song))
        Assert.Equal("O4C", IO.File.ReadAllText(Song))
        Assert.Equal("未対応のファイルです！", ClickThrough("btnSave", Song & ".doc"))
        Assert.False(IO.File.Exists(Song & ".doc"))
    End Sub

    <Fact>
    Public Sub Test_SoundsTheTestScale()
        Dim Log As New DeviceLog()
        ClickThrough("btnTest")
        Assert.Equal(8, Log.Wait(17).Where(Function(m) m.Msg.EndsWith("90")).Count())
    End Sub

End Class
