' Windows Forms dialog that reads connection and context values from the command line, loads the
' rows of WECO_OBJECT_TABLENAMES into a grid and lets the user tick a hidden flag per object
' class. FillData must run first: it sets the shared adapter, the DataSet table name in m_fillStr,
' the temp file path and the m_rmbId filter that the buttons later rely on. Closing buttons either
' only write the unticked class names to a temp text file with a leading code, or also save the
' grid through the adapter and copy each flag to WECO_OBJECTS. m_actIds is the single source for
' TMPPATH and WECO_RMB_ID, read through GetIdFromActIds.
Option Explicit On 
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports System.IO

Public Class Form1

    ''' <summary>
    ''' Connection, command and adapter are shared by FillData and Button1_Click; the adapter keeps
    ''' its select command so the command builder can derive update commands from it later.
    ''' </summary>
    Private myDataSet As DataSet = New DataSet
    Private myOleDbConnection As OleDbConnection = New OleDbConnection
    Private myOleDbSelectCommand As OleDbCommand = New OleDbCommand
    Private myOleDbDataAdapter As OleDbDataAdapter = New OleDbDataAdapter

    Public m_connStr As String = ""
    Public m_Table As String = ""
    ''' <summary>
    ''' Holds the schema prefix with a trailing dot, or stays empty so table names are used
    ''' unqualified.
    ''' </summary>
    Public m_TableSpace As String = ""
    Public m_action As String = ""
    ''' <summary>
    ''' Space-separated name/value pairs, for example "WECO_RMB_ID 0 TMPPATH c:\tmp\ ".
    ''' </summary>
    Public m_actIds As String = ""
    Public m_userPara As String = ""
    ''' <summary>
    ''' Stays 0 when WECO_RMB_ID is missing or not numeric; only values above 0 filter the select
    ''' and the updates.
    ''' </summary>
    Public m_rmbId As Int64
    ''' <summary>
    ''' Name of the DataSet table that the grid binds to and that the adapter fills and updates.
    ''' </summary>
    Public m_fillStr As String
    Public m_tmpPath As String
    ''' <summary>
    ''' Replaces the bound first grid column so WECO_IS_HIDDEN shows as a checkbox.
    ''' </summary>
    Friend WithEvents WECOISHIDDENDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewCheckBoxColumn

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' CommandArgumente lesen und nach Connectionstring, Tabelle, Tablespace,.. und den Aktionsparametern füllen
        Dim k As Integer = 0
        ' Arguments are positional: connection string, table, tablespace, action, id list, user
        ' parameter; any beyond the sixth are ignored.
        For Each s As String In My.Application.CommandLineArgs
            k += 1
            Select Case k
                Case 1
                    m_connStr = s
                Case 2
                    m_Table = s
                Case 3
                    m_TableSpace = s
                    ' The dot lets the value be prefixed directly to table names, e.g. "SCHEMA"
                    ' becomes "SCHEMA.WECO_OBJECTS".
                    If m_TableSpace.Length > 0 Then m_TableSpace = m_TableSpace & "."
                Case 4
                    m_action = s
                Case 5
                    m_actIds = s
                Case 6
                    m_userPara = s
            End Select
        Next s
        ' At least five arguments are needed before the database is read.
        If k >= 5 Then
            FillData()
        Else
            ' Built-in sample values are used only when the connection string is also shorter than
            ' five characters; otherwise nothing is loaded and the grid stays empty.
            If m_connStr.Length < 5 Then
                '' testdaten ...
                m_connStr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=d:\\dortetor\\project\\taltevio\\taltevio.mdb"
                m_connStr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=c:\\temp\\eg.mdb"
                m_Table = "WECO_TABLE_NAMES"
                m_TableSpace = ""
                m_action = ""
                m_actIds = "WECO_MAIN_PRJ_ID 0 WECO_LHOLD_ID 2 WECO_HOUSE_ID 1 WECO_DOC_ID 0 WECO_GRID_ID 0 WECO_FLOOR_ID 1 WECO_PLANART_ID 0 WECO_DRW_ID 1 WECO_DRW_HISTORY_ID 0 WECO_DRW_JOURNAL_ID 0 WECO_RMB_ID 0 WECO_ROOM_PK_ID 0 WECO_FACE_PK_ID 0 WECO_OBJECTS_PK_ID 0 WECO_VERSAND_ID 0 PRJPATH d:\Dortetor\project ACTPRJ d:\Dortetor\PROJECT\Taltevio\Taltevio.MDB TMPPATH c:\Dortetor\tmp "
                m_userPara = "WECO_DESCR1"

                FillData()

            End If
        End If
    End Sub


    ''' <summary>
    ''' Lists the parsed arguments in the text box; FillData later appends the select statement
    ''' below them.
    ''' </summary>
    Public Sub ShowInfo()
        Dim s As String = vbNewLine
        RichTextBox1.Clear()
        RichTextBox1.AppendText("Datenbank")
        RichTextBox1.AppendText(s)
        RichTextBox1.AppendText(m_connStr)
        RichTextBox1.WordWrap = True
        RichTextBox1.AppendText(s)
        RichTextBox1.AppendText("Tabelle    :")
        RichTextBox1.AppendText(m_Table)
        RichTextBox1.AppendText(s)
        RichTextBox1.AppendText("Tablespace :")
        RichTextBox1.AppendText(m_TableSpace)
        RichTextBox1.AppendText(s)
        RichTextBox1.AppendText("Aktuelle ID's")
        RichTextBox1.AppendText(s)
        RichTextBox1.AppendText(m_actIds)
        RichTextBox1.AppendText(s)
        RichTextBox1.AppendText("Benutzerparameter :")
        RichTextBox1.AppendText(m_userPara)
        RichTextBox1.AppendText(s)
    End Sub

    ''' <summary>
    ''' Finds the last occurrence of idname anywhere in m_actIds, including inside a longer name,
    ''' and returns the word after it. Trace: "WECO_RMB_ID 0 WECO_ROOM_PK_ID 0" with "WECO_RMB_ID"
    ''' drops up to the name, trims to "0 WECO_ROOM_PK_ID 0" and cuts at the first space to give
    ''' "0". A value starting with a quote is returned with the whole rest of the string. Not found
    ''' or any exception gives "".
    ''' </summary>
    Public Function GetIdFromActIds(ByVal idname As String) As String
        '' WECO_RMB_ID    -1
        '' ==> AktId

        Dim s As String = Me.m_actIds
        Dim sp As Integer
        Try
            sp = s.LastIndexOf(idname)
            If sp >= 0 Then
                sp = sp + idname.Length
                s = s.Remove(0, sp)
                s = s.Trim
                If Not s.StartsWith("'") Then
                    sp = s.IndexOf(" ")
                    If sp >= 0 Then
                        s = s.Remove(sp)
                    End If
                End If
                GetIdFromActIds = s
                Exit Function
            End If
        Catch ex As Exception
        End Try
        GetIdFromActIds = ""

    End Function

    Public Sub FillData()
        Dim s, x As String
        If m_TableSpace.Length > 0 Then
            ' An Oracle connection string is switched to the MSDAORA provider; 15 is the length of
            ' "OraOLEDB.Oracle". "Provider=OraOLEDB.Oracle;Data Source=X" gives p = 9, keeps
            ' ";Data Source=X" and yields "Provider=MSDAORA;Data Source=X". A match at position 0
            ' is not rewritten.
            Dim p As Int32 = m_connStr.LastIndexOf("OraOLEDB.Oracle")
            If p > 0 Then
                s = m_connStr.Remove(0, p + 15)
                m_connStr = "Provider=MSDAORA"
                m_connStr = m_connStr & s
            End If
        End If

        ShowInfo()

        m_tmpPath = GetIdFromActIds("TMPPATH")
        ' Quotes around the path are removed; the file name is appended directly, so TMPPATH must
        ' end with a path separator.
        m_tmpPath = m_tmpPath.Replace("'", "")
        If m_tmpPath.Length > 0 Then
            m_tmpPath = m_tmpPath & "solrevoObjClass.txt"
        End If

        s = GetIdFromActIds("WECO_RMB_ID")
        Try
            ' On a failed conversion m_rmbId keeps its earlier value.
            m_rmbId = Convert.ToInt64(s)
        Catch ex As Exception
        End Try

        ' Column order matters. Index 0 becomes the checkbox, index 1 is the name used by
        ' WriteTempData and Button1_Click, and index 5 is shrunk to its minimum width.
        x = "Select WECO_IS_HIDDEN, WECO_TABLE_NAME, WECO_DESCR1, WECO_LAYER, WECO_MACRO, WECO_PK_ID"
        x = x & " From "
        x = x & m_TableSpace
        x = x & "WECO_OBJECT_TABLENAMES "

        If m_rmbId > 0 Then
            x = x & "WHERE (WECO_RMB_ID =  "
            x = x & m_rmbId.ToString
            x = x & ")"
        End If

        x = x & " ORDER BY WECO_TABLE_NAME "

        RichTextBox1.AppendText(x)

        Dim dbOffen As Boolean = False
        Try
            myOleDbConnection.ConnectionString = m_connStr
            myOleDbConnection.Open()
            dbOffen = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Beim Öffnen der Datenbank ist ein Fehler aufgetreten.")
        End Try

        If dbOffen Then
            Try
                myOleDbSelectCommand.Connection = myOleDbConnection
                myOleDbSelectCommand.CommandText = x
                myOleDbDataAdapter.SelectCommand = myOleDbSelectCommand

                m_fillStr = ""
                m_fillStr = m_fillStr & "WECO_OBJECT_TABLENAMES"

                ' FillSchema with AddWithKey loads the primary key, which the command builder in
                ' Button1_Click needs to build its update commands.
                myDataSet.Tables.Add(m_fillStr)
                myOleDbDataAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey

                myOleDbDataAdapter.FillSchema(myDataSet, SchemaType.Mapped, m_fillStr)
                myOleDbDataAdapter.Fill(myDataSet, m_fillStr)

                DataGridView1.DataSource = myDataSet
                DataGridView1.DataMember = m_fillStr
                DataGridView1.AutoSize = True
                DataGridView1.Columns.Item(0).HeaderText = "Ausblenden"

                WECOISHIDDENDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewCheckBoxColumn
                WECOISHIDDENDataGridViewTextBoxColumn.DataPropertyName = "WECO_IS_HIDDEN"
                WECOISHIDDENDataGridViewTextBoxColumn.HeaderText = "Ausblenden"
                WECOISHIDDENDataGridViewTextBoxColumn.Name = "WECOISHIDDENDataGridViewTextBoxColumn"
                WECOISHIDDENDataGridViewTextBoxColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
                WECOISHIDDENDataGridViewTextBoxColumn.SortMode = Windows.Forms.DataGridViewColumnSortMode.Automatic
                DataGridView1.Columns.RemoveAt(0)

                DataGridView1.Columns.Insert(0, WECOISHIDDENDataGridViewTextBoxColumn)

                DataGridView1.Columns.Item(1).HeaderText = "Objektklasse"
                ' The class name is read-only because it identifies the row in the temp file and
                ' in the WECO_OBJECTS update.
                DataGridView1.Columns.Item(1).ReadOnly = True
                DataGridView1.Columns.Item(2).HeaderText = "Klasse - Bescheibung"
                DataGridView1.Columns.Item(3).HeaderText = "Layer"
                DataGridView1.Columns.Item(4).HeaderText = "Macro"
                DataGridView1.Columns.Item(0).Width = 80
                DataGridView1.Columns.Item(1).Width = 180
                DataGridView1.Columns.Item(2).Width = 180
                DataGridView1.Columns.Item(3).Width = 154
                DataGridView1.Columns.Item(4).Width = DataGridView1.Columns.Item(3).Width
                DataGridView1.Columns.Item(5).Width = DataGridView1.Columns.Item(5).MinimumWidth
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Beim Füllen der Liste ist ein Fehler aufgetreten.")
            End Try
        End If

        Try
            ' The connection is closed after loading; Button1_Click opens it again itself.
            myOleDbConnection.Close()
        Catch ex As Exception
        End Try

        DataGridView1.Refresh()
        DataGridView1.ClearSelection()
        DataGridView1.CurrentCell = Nothing
    End Sub

    ''' <summary>
    ''' Writes the code kenner, then one line per unticked row with its class name, "--" if there is
    ''' none, and "..." as the last line. Example: kenner 1, rows A unticked and B ticked gives "1",
    ''' "A", "...". Nothing is written when no temp path is known.
    ''' </summary>
    Private Sub WriteTempData(ByVal kenner As Integer)
        ''
        '' ==> Optionen in die Datei solrevoObjClass.txt schreiben
        ''

        Dim counter As Integer
        Dim b As Boolean = False
        Dim s As String

        If m_tmpPath.Length < 1 Then
            Exit Sub
        End If
        counter = 0
        ' The file is overwritten each time.
        Using outFile As StreamWriter = New StreamWriter(m_tmpPath)

            outFile.Write(kenner)
            For Each zeile As DataGridViewRow In DataGridView1.Rows
                ' An empty cell value counts as not hidden; text that is not a boolean is read as
                ' an integer where non-zero means hidden.
                s = zeile.Cells(0).Value.ToString
                If s.Length < 1 Then
                    s = "False"
                End If
                Try
                    b = Convert.ToBoolean(s)
                Catch ex As Exception
                    If Convert.ToInt32(s) = 0 Then
                        b = False
                    Else
                        b = True
                    End If
                End Try
                If b = False Then
                    outFile.Write(Environment.NewLine)
                    outFile.Write(zeile.Cells(1).Value.ToString)
                    counter = counter + 1
                End If
            Next
            If counter = 0 Then
                outFile.Write(Environment.NewLine)
                outFile.Write("--")
            End If
            outFile.Write(Environment.NewLine)
            outFile.Write("...") '' end of file
            outFile.Close()
        End Using

    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click

        ' Code 1 is written and the dialog closes without saving to the database.
        WriteTempData(1)
        Me.Close()

    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click

        ' Code 0 is written and the dialog closes without saving to the database.
        WriteTempData(0)
        Me.Close()

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim x As String
        Dim odbCommand As OleDbCommand = New OleDbCommand
        Dim odbCommandBuilder As OleDbCommandBuilder = New OleDbCommandBuilder(myOleDbDataAdapter)
        Dim lastChar As Integer
        Dim lastIndex As Integer

        Dim s As String = m_connStr.ToUpper
        ' For SQLOLEDB connections the hidden value is put in quotes in the update statement.
        Dim pos1 As Integer = s.IndexOf("SQLOLEDB")

        WriteTempData(2)

        ' Commits a pending cell edit so the adapter update sees it.
        Me.BindingContext(myDataSet, m_fillStr).EndCurrentEdit()
        Try
            myOleDbConnection.Open()
            ' If saving WECO_OBJECT_TABLENAMES fails, the connection is closed and no WECO_OBJECTS
            ' rows are changed.
            myOleDbDataAdapter.Update(myDataSet, m_fillStr)
        Catch ex As Exception
            myOleDbConnection.Close()
            MessageBox.Show(ex.Message)
            Exit Sub
        End Try

        Dim tableName As String

        For Each zeile As DataGridViewRow In DataGridView1.Rows
            tableName = CStr(zeile.Cells.Item(1).Value)
            Try
                ' A trailing character with code 0 is stripped from names of two or more
                ' characters.
                lastIndex = tableName.Length - 1
                If lastIndex > 0 Then
                    lastChar = Asc(tableName.Chars(lastIndex))
                    If lastChar = 0 Then
                        tableName = tableName.Remove(lastIndex, 1)
                    End If
                End If

            Catch ex As Exception
            End Try

            x = "Update "
            x = x & m_TableSpace
            x = x & "WECO_OBJECTS SET WECO_IS_HIDDEN = "
            ' Example with m_rmbId 7, a ticked row and no SQLOLEDB: "Update WECO_OBJECTS SET
            ' WECO_IS_HIDDEN = True WHERE (WECO_RMB_ID = 7 AND WECO_TABLE_NAME = ?)". The class
            ' name goes in as the parameter; an empty cell gives 0.
            s = zeile.Cells(0).Value.ToString
            If s.Length < 1 Then
                s = "0"
            End If
            If pos1 > 0 Then
                x = x & "'"
            End If
            x = x & s

            If pos1 > 0 Then
                x = x & "'"
            End If

            If m_rmbId > 0 Then
                x = x & " WHERE ("
                x = x & "WECO_RMB_ID = "
                x = x & m_rmbId.ToString
                x = x & " AND "
                x = x & "WECO_TABLE_NAME = ?"
                x = x & ")"
            Else
                x = x & " WHERE ("
                x = x & "WECO_TABLE_NAME = ?"
                x = x & ")"
            End If

            Try
                odbCommand.Connection = myOleDbConnection
                odbCommand.CommandText = x
                odbCommand.Parameters.Clear()
                odbCommand.Parameters.AddWithValue("?", If(tableName, ""))

                odbCommand.ExecuteNonQuery()
            Catch ex As Exception
                myOleDbConnection.Close()
                x = x & Environment.NewLine
                x = x & ex.Message
                MessageBox.Show(x, "WECO_OBJECTS")
                ' The connection is reopened so the following rows are still processed after a
                ' failed row.
                myOleDbConnection.Open() ' the next rows are still updated
            End Try
        Next

        myOleDbConnection.Close()

        Try
            myOleDbConnection.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "CloseDataBase")
        End Try

        Me.Close()
    End Sub

    ''' <summary>
    ''' Closes without writing the temp file or saving.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

        Me.Close()

    End Sub

    ''' <summary>
    ''' Sets the hidden checkbox of every row to wie and selects every row; moving the current cell
    ''' and RefreshEdit make the grid show the new values.
    ''' </summary>
    Public Sub SelectAll(ByVal wie As Boolean)

        DataGridView1.ClearSelection()

        For Each zeile As DataGridViewRow In DataGridView1.Rows
            zeile.Selected = True
            zeile.Cells(0).Value = wie
            DataGridView1.CurrentCell = zeile.Cells(0)
        Next

        DataGridView1.RefreshEdit()

    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        ' Clears the hidden flag on all rows.
        SelectAll(False)
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        ' Sets the hidden flag on all rows.
        SelectAll(True)
    End Sub
End Class
