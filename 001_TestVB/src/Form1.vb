''' <summary>
''' A Windows Forms panel that drives a CAD host through one velreVan.wpsInterface instance, m_wps:
''' it shows project settings, takes interactive point input, draws geometry, and writes and runs
''' macro scripts. Point input works through callbacks: a button starts StartGetPoint with a point
''' handler and a reset handler, and the host calls one of them back. The line workflow chains a
''' second, dynamic point input from the first handler and passes the first point on through m_p1.
''' The macro workflows get a .wps path from GetMacroPathName, write a header, a body and a footer,
''' then call Run_Art_Command. A host callback registered at load rebuilds the project list on
''' actions 129 and 130.
''' </summary>
Public Class Form1
    Dim m_actCommand As String

    ''' <summary>
    ''' First point of the line workflow. Load sets it to (3,0,0), and LinePointFunc1 replaces it
    ''' with the picked point before LinePointFunc2 measures from it.
    ''' </summary>
    Private m_p1 As New velreVan.wpsPoint

    ''' <summary>
    ''' Read once at load and used only as a drawing scale: with a factor of 1, the midpoint circle
    ''' gets radius 0.25 and the text gets height 0.2.
    ''' </summary>
    Public m_InputFaktor As Double

    Public m_wps As New velreVan.wpsInterface

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Form wird geloaded
        Dim aktFarbe As Integer

        ' Default first point used until the user picks one.
        m_p1.x = 3
        m_p1.y = 0 : m_p1.z = 0

        ' Must be read before ShowAllInfo, which shows this value in row 0.
        m_InputFaktor = m_wps.Settings.InputFaktor()

        ' The value that Color returns for this argument is shown as the current colour. Setting
        ' the text fires TextBoxFarbe_TextChanged, which sends the value back to the host if it
        ' lies in 0..255.
        aktFarbe = m_wps.Settings.Color(-9999)

        TextBoxFarbe.Text = Convert.ToString(aktFarbe)

        ShowAllInfo()

        'Call back function wird aufgebaut 
        m_wps.SetCadCallback(AddressOf MyCadCallBackFunction)

        ' The input factor is included because ShowAllInfo lists it.
        TabControl1.SelectTab(0)

    End Sub

    Private Sub TextBoxFarbe_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxFarbe.TextChanged
        'Text wurde in der Textbox geändert

        Dim aktFarbe As Integer

        Try
            ' Non-numeric or empty text, such as a cleared box while typing, makes ToInt32 throw,
            ' and the Catch reports it in a message box.
            aktFarbe = Convert.ToInt32(TextBoxFarbe.Text.ToString())
            ' Only 0..255 inclusive is passed on. For example, 300 parses but is ignored without a
            ' message.
            If aktFarbe >= 0 And aktFarbe < 256 Then
                'Farbe an solrevoWps übergeben
                m_wps.Settings.Color(aktFarbe)
            End If
        Catch ex As Exception
            Dim msg As String = "Kann die Farbe nicht voreinstellen:" & Environment.NewLine & ex.Message
            MsgBox(msg)
        End Try

    End Sub

    'Button_Click Makro Stabstahlbewehrung
    Private Sub Button_Sbw_Sample_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Sbw_Sample.Click

        ' Clears the path or error text left by an earlier macro run.
        Label_Info.Text = ""

        'Beispiel Punkteingabe zum makro Stabstahlbewehrung
        m_wps.StartGetPoint(AddressOf SbwPointFunc1, AddressOf SbwResetFunc, "Eingabepunkt Stabstahlmakro ", True)

    End Sub

    'Click Makro Mattenbewehrung
    Private Sub Button_Mbw_Sample_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Mbw_Sample.Click

        ' Clears the path or error text left by an earlier macro run.
        Label_Info.Text = ""

        'Beispiel Punkteingabe zum makro Mattenbewehrung
        m_wps.StartGetPoint(AddressOf MbwPointFunc1, AddressOf MbwResetFunc, "Eingabepunkt Mattenmakro ", True)

    End Sub

    ''' <summary>
    ''' Handler for the second point of the line workflow. It reports the 3D and 2D distances and
    ''' the angle from m_p1 to p, then draws a line, a midpoint circle, a text, a half arc and a
    ''' three-point arc.
    ''' </summary>
    Public Sub LinePointFunc2(ByVal p As velreVan.wpsPoint)

        Dim dist3d As Double
        Dim dist2d As Double
        Dim bwinkel As Double
        Dim wwinkel As Double

        Dim dpart As Double

        Dim p3 As New velreVan.wpsPoint
        Dim p4 As New velreVan.wpsPoint
        Dim pNext As New velreVan.wpsPoint

        'Beispiel für 2ten Punkt ... Abstand..., Winkel..., Mittelpunkt.... etc etc
        Dim sinfo As String

        RichTextBoxPunk2.Clear()

        ' True gives the 3D distance and False the plan distance, as the output texts label them.
        dist3d = m_wps.Math.Distance(m_p1, p, True)
        sinfo = "Der 3D Abstand ist:" & Convert.ToString(dist3d) & Environment.NewLine
        RichTextBoxPunk2.AppendText(sinfo)

        dist2d = m_wps.Math.Distance(m_p1, p, False)
        sinfo = "Der 2D Abstand ist:" & Convert.ToString(dist2d) & Environment.NewLine
        RichTextBoxPunk2.AppendText(sinfo)

        ' Angle is returned in radians and converted to degrees: π/2 gives 90.
        bwinkel = m_wps.Math.Angle(m_p1, p)
        wwinkel = bwinkel * 180 / Math.PI
        ' p3 is the midpoint. For m_p1 (3,0,0) and p (7,3,0) it is (5,1.5,0).
        p3.x = (m_p1.x + p.x) / 2
        p3.y = (m_p1.y + p.y) / 2
        p3.z = (m_p1.z + p.z) / 2
        sinfo = "Der Winkel  ist:" & Convert.ToString(bwinkel) & " Bogenm. " & Convert.ToString(wwinkel) & " Grad" & Environment.NewLine
        RichTextBoxPunk2.AppendText(sinfo)

        m_wps.Draw.Line(m_p1, p)
        m_wps.Draw.Circle(p3, m_InputFaktor / 4)

        ' These text settings are set before Draw.Text so they apply to it, and the text is
        ' rotated to follow the line.
        m_wps.Settings.TextJustify(4) : m_wps.Settings.TextRotation(bwinkel)
        m_wps.Settings.TextHeight(m_InputFaktor / 5) : m_wps.Settings.TextColor(4)


        m_wps.Draw.Text(p3, "Aber Hallo")


        'Farbe an solrevoWps übergeben
        m_wps.Settings.Color(2)
        ' Half the plan length. For the example above, dist2d 5 gives a radius of 2.5 centred on
        ' the midpoint, from the line angle through half a turn.
        dpart = dist2d / 2

        'ein Halbkreis
        '-------------------------------------------------
        m_wps.Draw.Arc(p3, dpart, bwinkel, bwinkel + Math.PI)

        ' ein Viertelbogen 
        ' benötigte Punkte bestimmen...
        '------------------------------------------------
        m_wps.Settings.Color(3)

        ' m_p1 wird der Startpunkt des Bogens

        ' Punkte auf der Linie durch den Mittelpunkt bestimmen
        ' z-Koordinate mitziehen
        p4 = m_wps.Math.Polar(p3, bwinkel, -dpart)
        ' Both points lie dpart from the midpoint along the line direction, one backwards and one
        ' forwards.
        pNext = m_wps.Math.Polar(p3, bwinkel, dpart)

        ' Both points are set to the height of the first point, so the arc ends at that height.
        p4.z = m_p1.z
        pNext.z = m_p1.z

        ' neuen Mittelpunkt bestimmen...z-Koordinate wird verändert
        p3.z = p4.z + dpart

        'Ausgabe des Bogens
        m_wps.Draw.Arc(m_p1, p3, pNext)

    End Sub

    ''' <summary>
    ''' Dynamic handler called during the second point input with the current cursor point. It
    ''' previews a circle on the midpoint whose diameter equals the 3D length of the segment.
    ''' </summary>
    Public Sub LineDynamicFunc(ByVal p As velreVan.wpsPoint)

        Dim dist3d As Double
        Dim p3 As New velreVan.wpsPoint

        p3.x = (m_p1.x + p.x) / 2
        p3.y = (m_p1.y + p.y) / 2
        p3.z = (m_p1.z + p.z) / 2
        dist3d = m_wps.Math.Distance(m_p1, p, True) 'Abfrage 3d Abstand
        m_wps.Draw.Circle(p3, dist3d / 2)

    End Sub

    'NCA Funktion für Punkteingabe 1, startet Punkteingabe 2
    Public Sub LinePointFunc1(ByVal p As velreVan.wpsPoint)

        'Startpunkt kopieren 
        m_p1 = p

        'Info in das Textfeld schreiben 
        RichTextBoxPunk2.AppendText("Geben Sie jetzt den zweiten Punkt ein")

        'Nächste Punkteingabe starten
        m_wps.StartDynamicPoint(AddressOf LinePointFunc2, AddressOf LineResetFunc, AddressOf LineDynamicFunc, "Punkt 2 eingeben")

    End Sub

    'NCA Funktion für Reset
    Public Sub LineResetFunc()

        'Info in das Textfeld schreiben 
        RichTextBoxPunk2.Clear()
        ' Reset handler shared by both point inputs of the line workflow; StartDefaultCommand ends
        ' the pending input.
        RichTextBoxPunk2.AppendText("Reset gedrueckt bei einer Eingabe oder Auswahl")
        'Beende Punkteingabe bzw. Auswahl 
        m_wps.StartDefaultCommand()

    End Sub

    ''' <summary>
    ''' Starts the line workflow: LinePointFunc1 receives the first point and LineResetFunc handles
    ''' a cancel.
    ''' </summary>
    Private Sub BtnLinie_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnLinie.Click
        RichTextBoxPunk2.Clear()
        RichTextBoxPunk2.AppendText("Geben Sie jetzt den ersten Punkt ein")
        RichTextBoxPunk2.AppendText(Environment.NewLine)
        RichTextBoxPunk2.AppendText("Sehen Sie auch in die Info Zeile in Ihrem CAD Programm")
        RichTextBoxPunk2.AppendText(Environment.NewLine)
        m_wps.StartGetPoint(AddressOf LinePointFunc1, AddressOf LineResetFunc, "Punkt 1 eingeben", True)

    End Sub

    'Function double to String
    ' sicherstellen, dass die _Funktion nicht schief geht
    'Integer zu String => 12 => "12"
    'Double zu String => 12.13 => "12.13"

    Public Function Double2String(ByVal val As Double) As String
        ' Turns a number into text with a dot as the decimal separator, for macro lines.
        Dim wert As String

        Try

            ' Under a culture with a decimal comma, 12,13 becomes "12.13".
            wert = val.ToString.Replace(",", ".")

        Catch ex As Exception

            wert = 0.0

        End Try

        ' On success this is the converted text.
        Return wert

    End Function



    ''' <summary>
    ''' Returns 0 on success and -1 on any exception, with PathOut then empty. It reads the first
    ''' line of solrevoStartWpsPath.txt in DEFAULTDIR to get a work folder, then recreates
    ''' solrevoStartWps.TXT there. With inDataDir False, work folder W and macro test_sbw, PathOut
    ''' becomes W\test_sbw.wps and the start file gets "@" plus that path. With True, prog mbw and
    ''' data folder D, PathOut becomes D\mbw\wps\test_mbw.wps and the start file gets just
    ''' "test_mbw".
    ''' </summary>
    Public Function GetMacroPathName(ByRef PathOut As String, ByVal prog As String, ByVal macroname As String, ByVal inDataDir As Boolean) _
                    As Integer
        ' PathOut... Pfad der wps Datei
        ' prog ...     "sbw" , "mbw", "sfb" , "wbs" 
        ' macroname ... name der Datei ohne Erweiterung
        ' inDataDir... True wenn das evtl. Makro im Stammverzeichnis liegt
        '              False wenn ein Makro einkompiliert werden muss, dann liegt das Makro im
        '              WorkVerzeichnis

        ' Pfad für WS2000.bat only...
        Dim datadir As String
        Dim workdir As String
        Dim codetoWrite As Integer

        Try

            ' Emptied first so a failure never leaves a path from an earlier call.
            PathOut = ""

            datadir = m_wps.Settings.Project("DATADIR")        ' Projektverzeichnis
            workdir = m_wps.Settings.Project("DEFAULTDIR")     ' Standardverzeichnis

            Dim newPath As String

            ' lesen des Work directories...
            newPath = System.IO.Path.Combine(workdir, "solrevoStartWpsPath.txt")

            Dim reader As System.IO.StreamReader
            Dim writer As System.IO.StreamWriter

            ' A missing file throws here, and the function returns -1.
            reader = My.Computer.FileSystem.OpenTextFileReader(newPath)
            ' An empty file yields Nothing, which makes the Path.Combine below throw, so the
            ' function also returns -1.
            Dim WorkFilePath As String = reader.ReadLine()
            reader.Close()

            ' wir benötigen als  Ergebnis den Makronamen bzw. Pfad mit Makroname

            'File solrevo muessen wir plattmachen
            newPath = System.IO.Path.Combine(WorkFilePath, "solrevoStartWps.TXT")
            Try
                ' A failed delete, for example when the file does not exist yet, is ignored; the
                ' writer below recreates the file.
                My.Computer.FileSystem.DeleteFile(newPath)
            Catch ex As Exception
            End Try

            ' File solrevo mit Inhalt neu schreiben...
            writer = My.Computer.FileSystem.OpenTextFileWriter(newPath, True, System.Text.Encoding.GetEncoding(1252))

            ' The two branches differ in what they write: the work-folder case writes the full
            ' path with an "@" prefix, the data-folder case writes only the bare name.
            If inDataDir = False Then
                ' wenn macro in work dir liegt...
                PathOut = System.IO.Path.Combine(WorkFilePath, macroname)
                PathOut = PathOut & ".wps"
                writer.Write("@")
                writer.WriteLine(PathOut)
            Else
                ' wenn macro in data dir liegt
                PathOut = System.IO.Path.Combine(datadir, prog)
                PathOut = System.IO.Path.Combine(PathOut, "wps")
                PathOut = System.IO.Path.Combine(PathOut, macroname)
                writer.WriteLine(macroname)
                PathOut = PathOut & ".wps"
            End If

            ' The start file must be closed before the host reads it.
            writer.Close()

        Catch ex As Exception

            ' Every failure in the outer Try returns -1, which the point handlers test so they
            ' stop before writing a macro.
            codetoWrite = -1
            PathOut = ""
            Return codetoWrite

        End Try
        ' Reached only on success; codetoWrite was never assigned, so it is 0.
        Return codetoWrite

    End Function


    ''' <summary>
    ''' Writes the opening block of a mesh macro. save_fsm here pairs with restore_fsm in
    ''' WriteMbwWpsFooter, so both must be written. Write errors are swallowed.
    ''' </summary>
    Public Sub WriteMbwWpsHeader(ByVal file As System.IO.StreamWriter)

        Try

            file.WriteLine(" ")
            file.WriteLine("save_fsm();")
            file.WriteLine("MANZECK=0; MKORB = 0; MPOSANZAHL=1;")
            file.WriteLine("MECK  = 1;  ;    MANSI = 3; MATDAR = 2;")
            file.WriteLine("MATTZEIFAK = 1.0;" & Chr(9) & "MPOSDAR = 7;" & Chr(9) & "MPOSDREWI =  90;" & Chr(9) & "MPOSORT     = 0;" & Chr(9) & "MVWI  = 0.0;" & Chr(9) & "MEIWI = 0.0;")
            file.WriteLine(" ")
            file.WriteLine(" ")

        Catch ex As Exception


        End Try

    End Sub

    ''' <summary>
    ''' Closes the block opened by WriteMbwWpsHeader and writes the END. line.
    ''' </summary>
    Public Sub WriteMbwWpsFooter(ByVal file As System.IO.StreamWriter)

        Try

            file.WriteLine(" ")
            file.WriteLine(" ")
            file.WriteLine("restore_fsm();")
            file.WriteLine("END.")

        Catch ex As Exception

        End Try

    End Sub

    'Funktion für Punkteingabe Mattenbewehrung
    Public Sub MbwPointFunc1(ByVal p As velreVan.wpsPoint)

        Dim pathAndName As String = ""
        Dim wpsfile As System.IO.StreamWriter

        ' The mesh macro lives in the data folder, so the start file gets the bare name test_mbw.
        If GetMacroPathName(pathAndName, "mbw", "test_mbw", True) <> 0 Then Exit Sub

        Try

            ' False overwrites any earlier macro instead of appending to it.
            wpsfile = My.Computer.FileSystem.OpenTextFileWriter(pathAndName, False, System.Text.Encoding.GetEncoding(1252))

            Label_Info.Text = pathAndName

            WriteMbwWpsHeader(wpsfile)

            wpsfile.WriteLine("MATTYP(" & Chr(34) & "R188A" & Chr(34) & ")" & ";")
            wpsfile.WriteLine("mattmod();")

            Dim line As String

            ' Only X and Y of the picked point reach the macro, so its height is dropped.
            line = "MATTANF.X=" & Double2String(p.x) & "; MATTANF.Y=" & Double2String(p.y)
            wpsfile.WriteLine(line)

            wpsfile.WriteLine("mattgeo();")

            WriteMbwWpsFooter(wpsfile)
            wpsfile.Close()

            ' Runs only after the file is closed, so the host reads the complete macro.
            m_wps.Run_Art_Command("matt_bew", "m65")

        Catch ex As Exception

            Label_Info.Text = "Fail Makro"

        End Try

    End Sub

    'NCA Funktion für Reset
    Public Sub MbwResetFunc()

        ' Reset handler for the mesh point input.
        Label_Info.Text = "Mattenmakro Eingabe abgebrochen"

        'Beende Punkteingabe bzw. Auswahl 
        m_wps.StartDefaultCommand()

    End Sub


    ''' <summary>
    ''' Adds one list row holding a setting name and its value. nr, the item count before Add, is
    ''' the index of the new row, because Add appends. On an exception the rest of that row is
    ''' skipped without a message.
    ''' </summary>
    Public Sub ShowOneInfo(ByVal which As String)

        Dim worte As String
        Dim nr As Integer

        Try

            worte = m_wps.Settings.Project(which)
            nr = ListViewPrjInfo.Items.Count
            ListViewPrjInfo.Items.Add(which, nr)
            ListViewPrjInfo.Items(nr).SubItems.Add(worte)

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' ListView.Clear also removes the columns, so they are added again on every refresh before any
    ''' row.
    ''' </summary>
    Public Sub ShowAllInfo()

        Try


            ListViewPrjInfo.View = View.Details
            ListViewPrjInfo.Clear()
            ListViewPrjInfo.Columns.Add("Variable", 100, HorizontalAlignment.Left)
            ListViewPrjInfo.Columns.Add("Wert", 300, HorizontalAlignment.Left)
            ListViewPrjInfo.Items.Add("Eingabefaktor", 0)
            ListViewPrjInfo.Items(0).SubItems.Add(Convert.ToString(m_InputFaktor))

            ShowOneInfo("AUFKURZ")
            ShowOneInfo("AUFLANG")
            ShowOneInfo("ZEICHNUNG")
            ShowOneInfo("ZEICHNDIR")
            ShowOneInfo("SYSDIR")
            ShowOneInfo("DEFAULTDIR")
            ShowOneInfo("DATADIR")
            ShowOneInfo("ORDERDIR")
            ShowOneInfo("PRGDIR")
            ShowOneInfo("WORKDIR")
            ShowOneInfo("BAVOR_1")
            ShowOneInfo("BAVOR_2")
            ShowOneInfo("BAVOR_3")
            ShowOneInfo("BAHER_1")
            ShowOneInfo("BAHER_2")
            ShowOneInfo("BAHER_3")
            ShowOneInfo("ARCHT_1")
            ShowOneInfo("ARCHT_2")
            ShowOneInfo("ARCHT_3")
            ShowOneInfo("SCHRI_1")
            ShowOneInfo("SCHRI_2")
            ShowOneInfo("SCHRI_3")
            ShowOneInfo("MY_EDITOR")
            ShowOneInfo("FIRMA_NAME1")
            ShowOneInfo("FIRMA_NAME2")
            ShowOneInfo("FIRMA_NAME3")
            ShowOneInfo("FIRMA_ORT")
            ShowOneInfo("FIRMA_PLZ")
            ShowOneInfo("FIRMA_STRASSE")
            ShowOneInfo("FIRMA_LAND")
            ShowOneInfo("FIRMA_E_MAIL")
            ShowOneInfo("FIRMA_TEL")
            ShowOneInfo("FIRMA_FAX")

            ' Redraws the list after all rows are added.
            ListViewPrjInfo.Update()


        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Host callback registered at load. Only actions 129 and 130, listed below as
    ''' WS2KEXIT_ANWENDUNG and WS2KMENU_FUNKTION, rebuild the project list; every other action code
    ''' is ignored.
    ''' </summary>
    Public Sub MyCadCallBackFunction(ByVal action As Integer)

        If action = 130 Or action = 129 Then

            'Info in das Textfeld schreiben 
            ListViewPrjInfo.Clear()
            ' ShowAllInfo clears the list again itself.
            ShowAllInfo()

        End If

        'WS2KPOINT '60    '  wird vom solrevoWps Programm aufgerufen, wenn eine Punkteingabe abgefragt wird
        'WS2KRESET '61    '  wird vom solrevoWps Programm aufgerufen, wenn eine Punkteingabe durch Reset abgebrochen wird
        'WS2KFUNC  '62    '  wird vom solrevoWps Programm aufgerufen, wenn das Kommando vapiStartupCommand gesetzt ist beim Start von Ws2000
        'WS2KDYNA  '63    '  wird vom solrevoWps Programm aufgerufen, wenn eine Dynamik für die Punkteingabe abgefragt wird
        'WS2KSET_PROJECT   '126
        'WS2KINIT_ANWENDUNG  '128
        'WS2KEXIT_ANWENDUNG  '129
        '   WS2KMENU_FUNKTION   '130
        '   START_DIALOG_IN_WS2000 '140
    End Sub


    ''' <summary>
    ''' Opening block of a bar macro, with the same save_fsm/restore_fsm pairing as the mesh header.
    ''' </summary>
    Public Sub WriteSbwWpsHeader(ByVal file As System.IO.StreamWriter)

        Try

            file.WriteLine(" ")
            file.WriteLine("save_fsm();")
            file.WriteLine("STABZEI=1;     ANZSTABZEI=2;     POSNRZEI=3;     VERTEILZEI=1;")
            file.WriteLine("VLPOSZEI=1;     ANSICHT=2;")
            file.WriteLine("STABSPIEG=0;     STABKREIS=1;     STABECKE=2;")
            file.WriteLine("BOGEN=0;     POSNRLI=1;")
            file.WriteLine("VTLABST=-0.500000*WCOIUF;     STABZEIFAK=1.000000;     POSDREWI=0.000000;")
            file.WriteLine("STABEIWI=270.000000;     VERLEGEWINKEL=0.000000;")
            file.WriteLine(" ")
            file.WriteLine(" ")

        Catch ex As Exception


        End Try

    End Sub

    ''' <summary>
    ''' Closes the block opened by WriteSbwWpsHeader.
    ''' </summary>
    Public Sub WriteSbwWpsFooter(ByVal file As System.IO.StreamWriter)

        Try

            file.WriteLine(" ")
            file.WriteLine(" ")
            file.WriteLine("restore_fsm();")
            file.WriteLine("END.")

        Catch ex As Exception

        End Try

    End Sub

    'Funktion für Punkteingabe Stabstahlbewehrung
    Public Sub SbwPointFunc1(ByVal p As velreVan.wpsPoint)

        Dim pathAndName As String = ""
        Dim wpsfile As System.IO.StreamWriter

        ' The bar macro goes to the work folder, so the start file gets "@" plus the full path.
        If GetMacroPathName(pathAndName, "sbw", "test_sbw", False) <> 0 Then Exit Sub

        Try

            wpsfile = My.Computer.FileSystem.OpenTextFileWriter(pathAndName, False, System.Text.Encoding.GetEncoding(1252))

            Label_Info.Text = pathAndName

            WriteSbwWpsHeader(wpsfile)

            'Formatierung (A3, A4 ...) festlegen
            wpsfile.WriteLine("BWFORM(" & Chr(34) & "A3" & Chr(34) & ")" & ";")
            ' Fixed count written into every bar macro.
            wpsfile.WriteLine("anzahl=5;")
            wpsfile.WriteLine("stabmod();")

            ' X and Y of the picked point become the bar start; the height is dropped.
            wpsfile.Write("STABANF.X=")
            wpsfile.Write(Double2String(p.x))
            wpsfile.WriteLine(";")
            wpsfile.Write("STABANF.Y=")
            wpsfile.Write(Double2String(p.y))
            wpsfile.WriteLine(";")


            ' Places the position number half a WCOIUF below the point. For p.y 2.5 this writes
            ' "r1 = 2.5 -  0.5 * WCOIUF;".
            wpsfile.WriteLine("r1 = " & Double2String(p.y) + " -  0.5 * WCOIUF;")
            wpsfile.WriteLine("LAGEPOSNR.X=" & Double2String(p.x) + "; LAGEPOSNR.Y=r1")
            wpsfile.WriteLine("stabgeo();")

            WriteSbwWpsFooter(wpsfile)
            wpsfile.Close()

            ' Runs only after the file is closed, so the host reads the complete macro.
            m_wps.Run_Art_Command("stab_bew", "b65")

        Catch ex As Exception

            Label_Info.Text = "Fail Makro"

        End Try

    End Sub


    'NCA Funktion für Reset
    Public Sub SbwResetFunc()

        ' Reset handler for the bar point input.
        Label_Info.Text = "Stabstahlmakro Eingabe abgebrochen"

        'Beende Punkteingabe bzw. Auswahl 
        m_wps.StartDefaultCommand()

    End Sub


End Class
