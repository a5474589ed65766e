''' <summary>solrevoObjClass (004) on a database made from the schema.</summary>
Public Class ObjClass004Tests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own database in a fresh folder, which Dispose deletes, so tests share no
    ''' data.
    ''' </summary>
    Private ReadOnly m_db As New Database()
    Private m_run As ProgramRun

    Public Sub New()
        ' WAND starts shown and DECKE hidden. Sorted by name, DECKE comes first, so the expected
        ' flags read {True, False}.
        m_db.AddClass("WAND", False, 0)
        m_db.AddClass("DECKE", True, 0)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Close ends a program still running, for example after a failed assertion, before the
        ' folder under it is deleted.
        If m_run IsNot Nothing Then m_run.Close()
        m_db.Dispose()
    End Sub

    Private ReadOnly Property ResultFile As String
        Get
            Return IO.Path.Combine(m_db.Folder, "solrevoObjClass.txt")
        End Get
    End Property

    Private Function Start() As ProgramRun
        ' Arguments are the connection string, the table, two empty ones, then "WECO_RMB_ID 0
        ' TMPPATH folder". There is no slash after the folder and no user parameter, and the info
        ' text is expected with one space before ORDER BY.
        m_run = New ProgramRun(GetType(solrevoObjClass.Form1).Assembly, m_db.ConnectionString, "WECO_OBJECT_TABLENAMES", "", "",
                               "WECO_RMB_ID 0 TMPPATH " & m_db.Folder)
        Assert.NotNull(m_run.MainForm)
        Return m_run
    End Function

    Private Function Flags() As IEnumerable(Of Boolean)
        ' Column 0 holds the hidden check box, so this gives one flag per row in grid order.
        Return m_run.Control(Of DataGridView)("DataGridView1").Rows.Cast(Of DataGridViewRow).Select(Function(r) CBool(r.Cells(0).Value))
    End Function

    Private Function Hidden(ByVal table As String) As List(Of String)
        ' Ordering by name lines the list up with the grid: DECKE, then WAND.
        Return m_db.Column("SELECT WECO_IS_HIDDEN FROM " & table & " ORDER BY WECO_TABLE_NAME")
    End Function

    <Fact>
    Sub Start_ListsClassesAndInfo()
        Start()
        Dim grid = m_run.Control(Of DataGridView)("DataGridView1")
        Assert.Equal({"DECKE", "WAND"}, grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(1).Value)))
        Assert.Equal({True, False}, Flags())
        Assert.IsType(Of DataGridViewCheckBoxColumn)(grid.Columns(0))
        Dim info = m_run.Control(Of RichTextBox)("RichTextBox1").Text
        Assert.Contains(m_db.ConnectionString, info)
        Assert.Contains("From WECO_OBJECT_TABLENAMES ORDER BY WECO_TABLE_NAME", info)
        Assert.Empty(m_run.Messages)
    End Sub

    <Fact>
    Sub SelectAll_ThenSave_UpdatesBothTablesAndWritesTwo()
        Start()
        ' Button5 clears every check box and Button6 sets them all. Both are checked before
        ' Button1 saves.
        m_run.Click("Button5")
        Assert.Equal({False, False}, Flags())
        m_run.Click("Button6")
        Assert.Equal({True, True}, Flags())
        m_run.Click("Button1")
        Assert.True(m_run.Ended())
        Assert.Equal({"True", "True"}, Hidden("WECO_OBJECTS"))
        Assert.Equal({"True", "True"}, Hidden("WECO_OBJECT_TABLENAMES"))
        ' With both classes hidden, the result file is expected to hold "2" and then "...".
        Assert.Equal({"2", "..."}, IO.File.ReadAllLines(ResultFile))
    End Sub

    <Fact>
    Sub NoObjects_WritesZero_AndCancelWritesNothing()
        Start()
        ' Button4 ends the program with "0". The file is then deleted so that the second run can
        ' show that Button2 writes none.
        m_run.Click("Button4")
        Assert.True(m_run.Ended())
        Assert.Equal({"0", "..."}, IO.File.ReadAllLines(ResultFile))
        IO.File.Delete(ResultFile)
        Start()
        m_run.Click("Button6")
        m_run.Click("Button2")
        Assert.True(m_run.Ended())
        Assert.False(IO.File.Exists(ResultFile))
        ' Though Button6 ticked both classes, cancelling leaves WECO_OBJECTS as set up: DECKE
        ' True, WAND False.
        Assert.Equal({"True", "False"}, Hidden("WECO_OBJECTS"))
    End Sub
End Class
