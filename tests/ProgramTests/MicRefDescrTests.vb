''' <summary>MicRefDescr (003) on a database made from the schema and design files of the MicroStation stand-in.</summary>
Public Class MicRefDescrTests
    Implements IDisposable

    Private ReadOnly m_db As New Database()
    Private m_run As ProgramRun

    Private Function Dgn(ByVal name As String) As String
        Return IO.Path.Combine(m_db.Folder, name & ".dgn")
    End Function

    Public Sub New()
        ' A attaches B, a lower-case "c" and X. X has no drawing row, so "fremd" stays. For "c",
        ' the tests expect the database row of C to be found. B attaches A with an empty
        ' description.
        IO.File.WriteAllLines(Dgn("A"), {Dgn("B") & vbTab & "alt B", Dgn("c") & vbTab & "alt C", Dgn("X") & vbTab & "fremd"})
        IO.File.WriteAllLines(Dgn("B"), {Dgn("A") & vbTab & ""})
        Dim sql = "INSERT INTO SYVIRIO_DRAWING (SYVIRIO_DRW_ID, SYVIRIO_PATHNAME, SYVIRIO_DESCR1, SYVIRIO_DESCR2, SYVIRIO_ACT_USER) VALUES (?, ?, ?, ?, ?)"
        m_db.Execute(sql, 1, Dgn("A"), "Grundriss A", "Plan A", "")
        ' Id 40002 lies above 32767, the top of a 16-bit integer. The first test expects this
        ' drawing to be selected too.
        m_db.Execute(sql, 40002, Dgn("B"), "Schnitt B", "Plan B", "")
        ' No file is written for C, so the run over all drawings is expected to report it as
        ' missing.
        m_db.Execute(sql, 3, Dgn("C"), "Ansicht C", "Plan C", "")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If m_run IsNot Nothing Then m_run.Close()
        m_db.Dispose()
    End Sub

    Private Function Start(ByVal drwId As Integer, ByVal ParamArray userPara() As String) As ProgramRun
        ' The fifth argument holds the id column, the id and "cxxxx". Any further arguments are
        ' user parameters; without "SYVIRIO_DESCR1", DESCR2 is expected to be used.
        Dim args As New List(Of String) From {m_db.ConnectionString, "SYVIRIO_DRAWING", "", "", "SYVIRIO_DRW_ID " & drwId & " cxxxx"}
        args.AddRange(userPara)
        m_run = New ProgramRun(GetType(MicRefDescr.Form1).Assembly, args.ToArray())
        Assert.NotNull(m_run.MainForm)
        Return m_run
    End Function

    Private Function Listed() As String()
        ' The list box is expected to hold each attachment path and, after it, a "Found in
        ' Database" line where the drawing is known.
        Return m_run.Control(Of ListBox)("ListBox1").Items.Cast(Of Object).Select(Function(o) o.ToString()).ToArray()
    End Function

    <Fact>
    Sub Start_ListsDrawingsAndSelectsTheGivenOne_AlsoAnIdAbove32767()
        Start(40002, "SYVIRIO_DESCR1")
        Dim grid = m_run.Control(Of DataGridView)("DataGridView1")
        Assert.Equal({Dgn("A"), Dgn("B"), Dgn("C")}, grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(0).Value)))
        ' The rows come in A, B, C order, so row 1 is B, the drawing whose id was passed.
        Assert.True(grid.Rows(1).Selected)
        Assert.Equal(Dgn("B"), m_run.Control(Of TextBox)("TextBox1").Text)
        Assert.Contains("Übergebene Zeichnungs ID40002", m_run.Control(Of RichTextBox)("RichTextBox1").Text)
        Assert.Empty(m_run.Messages)
    End Sub

    <Fact>
    Sub ChangeRefs_SetsDescriptionsFromDatabaseAndSaves()
        Start(1, "SYVIRIO_DESCR1")
        m_run.Click("Button1")
        ' X gets no result line, and its description "fremd" is kept when the file is saved.
        Assert.Equal({Dgn("B"), "Found in Database: Set alt B To Schnitt B", Dgn("c"), "Found in Database: Set alt C To Ansicht C", Dgn("X")}, Listed())
        Assert.Equal({Dgn("B") & vbTab & "Schnitt B", Dgn("c") & vbTab & "Ansicht C", Dgn("X") & vbTab & "fremd"}, IO.File.ReadAllLines(Dgn("A")))
    End Sub

    <Fact>
    Sub ChangeRefs_WithOtherUserParameter_TakesDescr2()
        ' Without the user parameter, SYVIRIO_DESCR2 is expected to be used, so B's description
        ' becomes "Plan B".
        Start(1)
        m_run.Click("Button1")
        Assert.Equal(Dgn("B") & vbTab & "Plan B", IO.File.ReadAllLines(Dgn("A"))(0))
    End Sub

    <Fact>
    Sub AllDrawings_ChangesEachExistingDrawing_AndReportsMissingOne()
        Start(1, "SYVIRIO_DESCR1")
        ' Button3 handles every drawing row. A and B are rewritten, and C, which has no file,
        ' leaves only "Zeichnung nicht vorhanden" in the list.
        m_run.Click("Button3")
        Assert.Equal(Dgn("B") & vbTab & "Schnitt B", IO.File.ReadAllLines(Dgn("A"))(0))
        ' B's single attachment, A, now carries A's DESCR1 "Grundriss A".
        Assert.Equal({Dgn("A") & vbTab & "Grundriss A"}, IO.File.ReadAllLines(Dgn("B")))
        Assert.Equal({"Zeichnung nicht vorhanden"}, Listed())
    End Sub

    <Fact>
    Sub ChangeRefs_WithoutDrawing_AsksForOne()
        Start(1, "SYVIRIO_DESCR1")
        ' The text box is cleared through Run, on the program's own thread, as WinForms controls
        ' require.
        m_run.Run(Sub() m_run.Control(Of TextBox)("TextBox1").Text = "")
        m_run.Click("Button1")
        Assert.Contains(m_run.Messages, Function(m) m.Contains("Sie müssen zuerst eine Zeichnung auswählen"))
    End Sub
End Class
