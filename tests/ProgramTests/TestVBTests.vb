Imports DortetorSolrevo

''' <summary>TestVB (001) against the CAD stand-in, which plays the user's clicks in the drawing.</summary>
Public Class TestVBTests
    Implements IDisposable

    ''' <summary>
    ''' A GUID-named temp folder per test instance holds the CAD instance files and the folders the
    ''' macros use.
    ''' </summary>
    Private ReadOnly m_dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "cad" & Guid.NewGuid().ToString("N"))
    Private m_run As ProgramRun

    Public Sub New()
        IO.Directory.CreateDirectory(m_dir)
        ' The variable is set for the whole test process before TestVB starts, and every test here
        ' relies on it naming this folder.
        Environment.SetEnvironmentVariable("DORTETOR_CAD_DIR", m_dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If m_run IsNot Nothing Then m_run.Close()
        ' Close ends TestVB first, so the program no longer runs when the folder is deleted.
        IO.Directory.Delete(m_dir, True)
    End Sub

    ''' <summary>Makes CAD instance nr run, with its DEFAULTDIR and DATADIR in the test folder.</summary>
    Private Sub StartCad(ByVal nr As Integer)
        ' Each instance gets one file named Application plus its number. ZEICHNDIR and ZEICHNUNG
        ' form the drawing path that the chooser shows, for example folder "/dwg1" and "Plan1".
        IO.File.WriteAllLines(IO.Path.Combine(m_dir, "Application" & nr & ".txt"), {
            "EINGABEFAKTOR=2.5", "AUFKURZ=P" & nr, "ZEICHNDIR=" & m_dir & "/dwg" & nr, "ZEICHNUNG=Plan" & nr,
            "DEFAULTDIR=" & m_dir, "DATADIR=" & m_dir & "/data"})
    End Sub

    Private Function StartTestVB() As ProgramRun
        ' TestVB gets no arguments and is expected to find the running CAD instance on its own.
        m_run = New ProgramRun(GetType(Test_VB.Form1).Assembly)
        Assert.NotNull(m_run.MainForm)
        Return m_run
    End Function

    Private Function Info(ByVal p As ProgramRun, ByVal row As Integer) As String
        ' SubItems(1) holds the value column, while Items(row).Text holds the name.
        Return p.Control(Of ListView)("ListViewPrjInfo").Items(row).SubItems(1).Text
    End Function

    <Fact>
    Sub Start_ShowsProjectValuesAndCadColour()
        StartCad(1)
        Dim p = StartTestVB()
        Dim list = p.Control(Of ListView)("ListViewPrjInfo")
        ' There are 34 rows, from Eingabefaktor at row 0 to FIRMA_FAX at row 33.
        Assert.Equal(34, list.Items.Count)
        Assert.Equal("Eingabefaktor", list.Items(0).Text)
        ' The expected text goes through Convert.ToString, so it uses the current culture's
        ' decimal separator, for example "2,5" under German settings.
        Assert.Equal(Convert.ToString(2.5), Info(p, 0))
        Assert.Equal("AUFKURZ", list.Items(1).Text)
        Assert.Equal("P1", Info(p, 1))
        Assert.Equal("FIRMA_FAX", list.Items(33).Text)
        Assert.Equal(CadApplication.Running(1).Color.ToString(), p.Control(Of TextBox)("TextBoxFarbe").Text)
        Assert.Empty(p.Messages)
    End Sub

    <Fact>
    Sub Start_WithoutCad_ShowsMessageAndOpens()
        Dim p = StartTestVB()
        Dim list = p.Control(Of ListView)("ListViewPrjInfo")
        ' With no instance file, TestVB is still expected to open after the message, and it shows
        ' -1 for the values and the colour.
        Assert.Contains(p.Messages, Function(m) m.Contains("NO dortetor CAD Server running"))
        Assert.Equal("Eingabefaktor", list.Items(0).Text)
        Assert.Equal("-1", Info(p, 0))
        Assert.Equal("-1", p.Control(Of TextBox)("TextBoxFarbe").Text)
    End Sub

    <Fact>
    Sub Start_WithTwoCads_ChooserPicksTheInstance()
        StartCad(1)
        StartCad(2)
        ' The run is built directly rather than through StartTestVB. MainForm waits for a TestVB
        ' form, which can only show after the chooser, a form of solrevoWpsCom, has been answered.
        Dim p As New ProgramRun(GetType(Test_VB.Form1).Assembly)
        m_run = p
        Dim chooser = p.WaitFor(Function() ProgramRun.OpenForm(GetType(solrevoWpsCom.Form1).Assembly))
        ' The button text joins the drawing folder and the drawing with a backslash: m_dir &
        ' "/dwg1", then "\Plan1".
        Assert.Equal(m_dir & "/dwg1\Plan1", chooser.Controls("Button1").Text)
        Assert.Equal(m_dir & "/dwg2\Plan2", chooser.Controls("Button2").Text)
        ' Only two instances run, so Button3 stays hidden.
        Assert.False(chooser.Controls("Button3").Visible)
        ' Invoke runs the click on the chooser's thread. Button2 picks instance 2, whose AUFKURZ
        ' is P2.
        chooser.Invoke(Sub() CType(chooser.Controls("Button2"), Button).PerformClick())
        Assert.Equal("P2", Info(p, 1))
    End Sub

    <Fact>
    Sub ColourBox_SetsCadColour_AndRejectsText()
        StartCad(1)
        Dim p = StartTestVB()
        ' A number typed into the box is expected to set the instance's colour at once.
        p.Run(Sub() p.Control(Of TextBox)("TextBoxFarbe").Text = "7")
        Assert.Equal(7, CadApplication.Running(1).Color)
        ' Text that is not a number gives a message, and the colour stays 7.
        p.Run(Sub() p.Control(Of TextBox)("TextBoxFarbe").Text = "rot")
        Assert.Contains(p.Messages, Function(m) m.Contains("Kann die Farbe nicht voreinstellen"))
        Assert.Equal(7, CadApplication.Running(1).Color)
    End Sub

    <Fact>
    Sub PointInput_TwoPicksDrawAndShowWhatTheCadComputed()
        StartCad(1)
        Dim p = StartTestVB()
        Dim cad = CadApplication.Running(1)
        ' BtnLinie starts point input, and the CAD prompts for the first point.
        p.Click("BtnLinie")
        Assert.Equal("Punkt 1 eingeben", cad.Prompt)
        ' Run executes the pick on TestVB's thread and waits, answering message boxes, until it is
        ' done.
        p.Run(Sub() cad.Pick(0, 0))
        Assert.Equal("Punkt 2 eingeben", cad.Prompt)
        ' Moving after the first pick gives a single preview circle with 5.0 in P(3), and nothing
        ' is drawn yet.
        p.Run(Sub() cad.Move(6, 8))
        Assert.Equal("Kreis", cad.Preview.Single().Kind)
        Assert.Equal(5.0, cad.Preview.Single().P(3))
        Assert.Empty(cad.Elements)
        ' Picking (3, 4) after (0, 0) gives a distance of 5 in both 3D and 2D, from the 3-4-5
        ' triangle, and an angle of Atan2(4, 3) in radians.
        p.Run(Sub() cad.Pick(3, 4))
        Dim text = p.Control(Of RichTextBox)("RichTextBoxPunk2").Text
        Assert.Contains("Der 3D Abstand ist:5", text)
        Assert.Contains("Der 2D Abstand ist:5", text)
        Assert.Contains("Der Winkel  ist:" & Convert.ToString(Math.Atan2(4, 3)), text)
        ' The second pick ends the preview and leaves five elements in this order. The text "Aber
        ' Hallo" has colour 4 and the first arc colour 2.
        Assert.Equal({"Linie", "Kreis", "Text", "Bogen", "Bogen3P"}, cad.Elements.Select(Function(el) el.Kind))
        Assert.Equal("Aber Hallo", cad.Elements(2).Text)
        Assert.Equal(4, cad.Elements(2).Color)
        Assert.Equal(2, cad.Elements(3).Color)
        Assert.Empty(cad.Preview)
    End Sub

    <Fact>
    Sub PointInput_ResetShowsMessageAndEndsInput()
        StartCad(1)
        Dim p = StartTestVB()
        Dim cad = CadApplication.Running(1)
        p.Click("BtnLinie")
        ' A reset in the CAD is expected to end point input and write "Reset gedrueckt".
        p.Run(Sub() cad.Reset())
        Assert.Contains("Reset gedrueckt", p.Control(Of RichTextBox)("RichTextBoxPunk2").Text)
        Assert.False(cad.InputActive)
    End Sub


    <Fact>
    Sub BarMacro_WritesMacroAndControlFileInWorkFolder()
        StartCad(1)
        Dim work = IO.Path.Combine(m_dir, "work")
        IO.Directory.CreateDirectory(work)
        ' solrevoStartWpsPath.txt in DEFAULTDIR names the work folder. It ends with a line break
        ' here, while the mesh test writes it without one.
        IO.File.WriteAllText(IO.Path.Combine(m_dir, "solrevoStartWpsPath.txt"), work & Environment.NewLine)
        Dim p = StartTestVB()
        Dim cad = CadApplication.Running(1)
        ' Selecting tab 1 through Run, on the program's thread, shows the macro buttons.
        p.Run(Sub() p.Control(Of TabControl)("TabControl1").SelectedIndex = 1)
        p.Click("Button_Sbw_Sample")
        ' The expected prompt ends with a space.
        Assert.Equal("Eingabepunkt Stabstahlmakro ", cad.Prompt)
        p.Run(Sub() cad.Pick(2, 3))
        Dim macro = IO.Path.Combine(work, "test_sbw.wps")
        Assert.Equal(macro, p.Control(Of Label)("Label_Info").Text)
        Dim lines = IO.File.ReadAllLines(macro)
        Assert.Contains("STABANF.X=2;", String.Join("", lines))
        Assert.Contains("STABANF.Y=3;", String.Join("", lines))
        Assert.Equal("END.", lines.Last())
        ' The control file holds "@" and the full macro path, and the CAD receives the single
        ' command "stab_bew b65".
        Assert.Equal({"@" & macro}, IO.File.ReadAllLines(IO.Path.Combine(work, "solrevoStartWps.TXT")))
        Assert.Equal({"stab_bew b65"}, cad.Commands)
    End Sub

    <Fact>
    Sub MeshMacro_WritesMacroInDataFolder()
        StartCad(1)
        Dim work = IO.Path.Combine(m_dir, "work")
        ' The mesh macro goes into DATADIR/mbw/wps, not into the work folder, so both folders are
        ' created first.
        Dim wpsDir = IO.Path.Combine(m_dir, "data", "mbw", "wps")
        IO.Directory.CreateDirectory(work)
        IO.Directory.CreateDirectory(wpsDir)
        IO.File.WriteAllText(IO.Path.Combine(m_dir, "solrevoStartWpsPath.txt"), work)
        Dim p = StartTestVB()
        Dim cad = CadApplication.Running(1)
        p.Run(Sub() p.Control(Of TabControl)("TabControl1").SelectedIndex = 1)
        p.Click("Button_Mbw_Sample")
        p.Run(Sub() cad.Pick(2, 3))
        Dim macro = IO.Path.Combine(wpsDir, "test_mbw.wps")
        Assert.Contains("MATTANF.X=2; MATTANF.Y=3", IO.File.ReadAllLines(macro))
        ' Unlike the bar macro, the control file holds only the macro name, with no "@" or path.
        Assert.Equal({"test_mbw"}, IO.File.ReadAllLines(IO.Path.Combine(work, "solrevoStartWps.TXT")))
        Assert.Equal({"matt_bew m65"}, cad.Commands)
    End Sub

    <Fact>
    Sub Macro_WithoutPathFile_WritesNothing_AndResetAborts()
        ' No solrevoStartWpsPath.txt is written, so after the pick no command reaches the CAD and
        ' Label_Info stays empty.
        StartCad(1)
        Dim p = StartTestVB()
        Dim cad = CadApplication.Running(1)
        p.Run(Sub() p.Control(Of TabControl)("TabControl1").SelectedIndex = 1)
        p.Click("Button_Sbw_Sample")
        p.Run(Sub() cad.Pick(2, 3))
        Assert.Empty(cad.Commands)
        Assert.Equal("", p.Control(Of Label)("Label_Info").Text)
        p.Click("Button_Mbw_Sample")
        ' A reset during mesh input is expected to report the abort in Label_Info.
        p.Run(Sub() cad.Reset())
        Assert.Equal("Mattenmakro Eingabe abgebrochen", p.Control(Of Label)("Label_Info").Text)
    End Sub

    <Fact>
    Sub CadMenuNotification_RefreshesProjectList()
        StartCad(1)
        Dim p = StartTestVB()
        Dim cad = CadApplication.Running(1)
        Dim file = IO.Path.Combine(m_dir, "Application1.txt")
        ' Changes AUFKURZ and adds FIRMA_TEL in the instance file. MenuFunction then has TestVB
        ' read the values again.
        IO.File.WriteAllLines(file, IO.File.ReadAllLines(file).Select(Function(l) If(l.StartsWith("AUFKURZ="), "AUFKURZ=P-neu", l)).Concat({"FIRMA_TEL=0123 456"}))
        p.Run(Sub() cad.MenuFunction())
        Assert.Equal("P-neu", Info(p, 1))
        ' FIRMA_TEL sits at row 32, just before FIRMA_FAX, and the row count stays 34.
        Assert.Equal("0123 456", Info(p, 32))
        Assert.Equal(34, p.Control(Of ListView)("ListViewPrjInfo").Items.Count)
    End Sub
End Class
