''' <summary>solrevoObjClass (002) on a database made from the schema.</summary>
Public Class ObjClassTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets a fresh database, which Dispose deletes together with any result file.
    ''' </summary>
    Private ReadOnly m_db As New Database()
    Private m_run As ProgramRun

    Public Sub New()
        m_db.AddClass("WAND", False, 0)
        m_db.AddClass("DECKE", True, 0)
        ' TUER gets room id 5 and the other two get 0, so starting with room id 5 lists only TUER.
        m_db.AddClass("TUER", False, 5)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If m_run IsNot Nothing Then m_run.Close()
        m_db.Dispose()
    End Sub

    Private ReadOnly Property ResultFile As String
        Get
            Return IO.Path.Combine(m_db.Folder, "solrevoObjClass.txt")
        End Get
    End Property

    Private Function Start(Optional ByVal rmbId As Integer = 0, Optional ByVal conn As String = Nothing) As ProgramRun
        ' When conn is given it replaces the connection string, for example to point at a missing
        ' file. The folder is passed with a trailing "/", and WECO_DESCR1 goes in as the user
        ' parameter, which the info text is expected to repeat.
        m_run = New ProgramRun(GetType(solrevoObjClass.Form1).Assembly, If(conn, m_db.ConnectionString), "WECO_OBJECT_TABLENAMES", "", "",
                               "WECO_RMB_ID " & rmbId & " TMPPATH " & m_db.Folder & "/", "WECO_DESCR1")
        Assert.NotNull(m_run.MainForm)
        Return m_run
    End Function

    Private Function Grid() As DataGridView
        Return m_run.Control(Of DataGridView)("DataGridView1")
    End Function

    Private Function Names() As IEnumerable(Of String)
        ' Column 1 holds the class name and column 0 the hidden check box.
        Return Grid().Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(1).Value))
    End Function

    Private Function Flags() As IEnumerable(Of Boolean)
        Return Grid().Rows.Cast(Of DataGridViewRow).Select(Function(r) CBool(r.Cells(0).Value))
    End Function

    <Fact>
    Sub Start_ListsClassesWithHiddenCheckBox_AndInfo()
        Start()
        Assert.Equal({"DECKE", "TUER", "WAND"}, Names())
        ' Sorted by name, the rows are DECKE, TUER, WAND, and only DECKE was added hidden.
        Assert.Equal({True, False, False}, Flags())
        Assert.IsType(Of DataGridViewCheckBoxColumn)(Grid().Columns(0))
        Assert.Equal("Ausblenden", Grid().Columns(0).HeaderText)
        Dim info = m_run.Control(Of RichTextBox)("RichTextBox1").Text
        Assert.Contains(m_db.ConnectionString, info)
        Assert.Contains("Benutzerparameter :WECO_DESCR1", info)
        Assert.Contains("From WECO_OBJECT_TABLENAMES  ORDER BY WECO_TABLE_NAME", info)
        ' Joining the messages into the assertion text shows any unexpected message box when the
        ' check fails.
        Assert.True(m_run.Messages.Count = 0, String.Join("|", m_run.Messages))
    End Sub

    <Fact>
    Sub Start_WithRoomId_ListsOnlyThatRoom()
        Start(5)
        Assert.Equal({"TUER"}, Names())
        ' The info text shows the WHERE clause built from the room id, with two spaces before the
        ' 5.
        Assert.Contains("WHERE (WECO_RMB_ID =  5)", m_run.Control(Of RichTextBox)("RichTextBox1").Text)
    End Sub

    <Fact>
    Sub Start_WithMissingDatabase_ShowsOpenError()
        ' No file fehlt.mdb exists, so opening fails. The program is expected to show its error
        ' and leave the grid empty.
        Start(conn:="Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & m_db.Folder & "/fehlt.mdb")
        Assert.Contains(m_run.Messages, Function(m) m.StartsWith("Beim Öffnen der Datenbank ist ein Fehler aufgetreten."))
        Assert.Equal(0, Grid().Rows.Count)
    End Sub

    <Fact>
    Sub SelectAllButtons_SetEveryCheckBox()
        Start()
        ' Button6 ticks every row and Button5 clears them all again.
        m_run.Click("Button6")
        Assert.Equal({True, True, True}, Flags())
        m_run.Click("Button5")
        Assert.Equal({False, False, False}, Flags())
    End Sub

    <Fact>
    Sub SaveAndClose_WritesResultAndBothTables()
        Start()
        ' As a user's first click in the grid unticks row 0, the current row, and saves at once.
        m_run.Run(Sub()
                      Grid().CurrentCell = Grid().Rows(0).Cells(0)
                      Grid().Rows(0).Cells(0).Value = False
                  End Sub)
        m_run.Click("Button1")
        Assert.True(m_run.Ended())
        ' The first line "2" belongs to Button1. Then come the classes not hidden, which is all
        ' three now that DECKE is unticked, and "..." closes the file.
        Assert.Equal({"2", "DECKE", "TUER", "WAND", "..."}, IO.File.ReadAllLines(ResultFile))
        ' Saving wrote False for every class into WECO_OBJECT_TABLENAMES, and the next line checks
        ' WECO_OBJECTS the same way.
        Assert.Equal({"False", "False", "False"}, m_db.Column("SELECT WECO_IS_HIDDEN FROM WECO_OBJECT_TABLENAMES ORDER BY WECO_TABLE_NAME"))
        Assert.Equal({"False", "False", "False"}, m_db.Column("SELECT WECO_IS_HIDDEN FROM WECO_OBJECTS ORDER BY WECO_TABLE_NAME"))
        Assert.Empty(m_run.Messages)
    End Sub

    <Fact>
    Sub SaveAndClose_WithAllHidden_WritesDashes_AndARowThatFailsStopsNoOther()
        ' The trigger makes the WECO_OBJECTS update of DECKE fail, so the test can see how one
        ' failing row is handled.
        m_db.Execute("CREATE TRIGGER gesperrt BEFORE UPDATE ON WECO_OBJECTS WHEN OLD.WECO_TABLE_NAME = 'DECKE' BEGIN SELECT RAISE(ABORT, 'gesperrt'); END")
        Start()
        m_run.Click("Button6")
        m_run.Click("Button1")
        ' With every class hidden, no name is left to list, and "--" is written instead.
        Assert.Equal({"2", "--", "..."}, IO.File.ReadAllLines(ResultFile))
        ' DECKE was already True, so its failed update still reads True. TUER and WAND are still
        ' written after the failure, and exactly one message reports it.
        Assert.Equal({"True", "True", "True"}, m_db.Column("SELECT WECO_IS_HIDDEN FROM WECO_OBJECTS ORDER BY WECO_TABLE_NAME"))
        Assert.Equal(1, m_run.Messages.Count)
    End Sub

    <Fact>
    Sub SessionOnly_NoObjects_AndCancel_LeaveDatabase()
        Start()
        m_run.Click("Button5")
        ' Button3 writes "1" and the shown names but leaves the database alone, as the next run
        ' finds DECKE still hidden.
        m_run.Click("Button3")
        Assert.True(m_run.Ended())
        Assert.Equal({"1", "DECKE", "TUER", "WAND", "..."}, IO.File.ReadAllLines(ResultFile))
        Start()
        m_run.Click("Button4")
        ' Button4 writes "0" followed by the names not hidden in the database, TUER and WAND.
        Assert.Equal({"0", "TUER", "WAND", "..."}, IO.File.ReadAllLines(ResultFile))
        IO.File.Delete(ResultFile)
        Start()
        ' Button2 closes without a result file and without changing either table.
        m_run.Click("Button2")
        Assert.True(m_run.Ended())
        Assert.False(IO.File.Exists(ResultFile))
        Assert.Equal({"True", "False", "False"}, m_db.Column("SELECT WECO_IS_HIDDEN FROM WECO_OBJECT_TABLENAMES ORDER BY WECO_TABLE_NAME"))
    End Sub
End Class
