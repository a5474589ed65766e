' Lets the user choose which object-class tables are hidden: rows from WECO_OBJECT_TABLENAMES are
' loaded over OLE DB into a grid, each row gets a hidden checkbox, and every flag is written back
' to both WECO_OBJECTS and WECO_OBJECT_TABLENAMES. Load reads the connection string and an ID
' string from the command line. FillData takes a temp-file path from that ID string and fills the
' grid, and the buttons then save, cancel or set every flag at once. The single connection object
' is opened and closed separately by the load and by the save. Saving and one exit button write a
' status code to the temp file when a path was given.
Imports System.Data.OleDb

Public Class Form1

    ''' <summary>
    ''' Filled from command-line argument 1, or from a fixed Jet connection string in stand-alone
    ''' mode.
    ''' </summary>
    Public m_connStr As String = ""
    Public m_Table As String
    ''' <summary>
    ''' Argument 5: a space-separated string of names, each followed by its value, searched by
    ''' GetIdFromActIds.
    ''' </summary>
    Public m_actIds As String = ""
    Public m_fillStr As String
    ''' <summary>
    ''' Full path of the result file, or empty when no TMPPATH was passed, in which case
    ''' WriteTempData writes nothing.
    ''' </summary>
    Public m_tmpPath As String

    Dim myDataSet As New DataSet()
    ''' <summary>
    ''' Shared by FillData and Button1_Click, which each open and close it.
    ''' </summary>
    Dim myOleDbConnection As New OleDbConnection()
    Dim myOleDbSelectCommand As New OleDbCommand()
    Dim myOleDbDataAdapter As New OleDbDataAdapter()

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim j As Integer = 0
        Dim f As String

        m_actIds = ""
        j = 0

        ' Only the first and fifth arguments are kept; after the loop, j holds the argument count.
        For Each f In My.Application.CommandLineArgs
            Select Case j
                Case 0   ' Argument 1: connStr
                    m_connStr = f
                Case 4   ' Argument 5: ActIds
                    m_actIds = f
            End Select
            j = j + 1
        Next

        ' Aufruf mit ActIds
        If j >= 5 Then
            ' Five or more arguments load the data even when the connection string is short.
            FillData()
            Return
        End If

        ' Aufruf im stand alone modus
        If m_connStr.Length < 5 Then
            ' Used when there are fewer than five arguments and the first is shorter than five
            ' characters; with one to four arguments and a longer first argument, nothing is
            ' loaded.
            m_connStr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=D:\\Dortetor\\PROJECT\\Taltevio\\Wolfsburg\\HGS-WOB\\2og.mdb"
            FillData()
        End If
    End Sub

    ''' <summary>
    ''' Shows the connection string and the raw argument string in the text box; FillData then
    ''' appends the query text.
    ''' </summary>
    Public Sub ShowInfo()
        Dim crlf As String = System.Environment.NewLine()

        RichTextBox1.Clear()

        RichTextBox1.AppendText("Datenbank")
        RichTextBox1.AppendText(crlf)
        RichTextBox1.AppendText(m_connStr)
        RichTextBox1.WordWrap = True
        RichTextBox1.AppendText(crlf)
        RichTextBox1.AppendText("Temppfad")
        RichTextBox1.AppendText(crlf)
        RichTextBox1.AppendText(m_actIds)
        RichTextBox1.AppendText(crlf)

    End Sub

    ''' <summary>
    ''' Returns the token after the last occurrence of idname, or "" if it is absent. Example:
    ''' "TMPPATH C:\t USER x" gives "C:\t". A value starting with a quote is returned with
    ''' everything after it, quotes included, so a quoted value has to come last.
    ''' </summary>
    Public Function GetIdFromActIds(ByVal idname As String) As String
        Dim s As String = m_actIds
        Dim pos As Integer
        Dim val As String

        Try
            pos = s.LastIndexOf(idname)
            If pos >= 0 Then
                pos = pos + idname.Length
                val = s.Remove(0, pos)
                val = val.Trim()
                If Not val.StartsWith("'") Then
                    pos = val.IndexOf(" ")
                    If pos >= 0 Then
                        val = val.Remove(pos)
                    End If
                End If
                Return val
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return ""
    End Function

    Public Sub FillData()
        ShowInfo()

        m_tmpPath = GetIdFromActIds("TMPPATH")
        ' Stripping the quotes lets a quoted path contain spaces; for example, "TMPPATH 'C:\a b'"
        ' gives "C:\a b\\solrevoObjClass.txt".
        m_tmpPath = m_tmpPath.Replace("'", "")
        If m_tmpPath.Length > 0 Then
            m_tmpPath = m_tmpPath + "\\solrevoObjClass.txt"
        End If

        Dim queryString As String = "Select WECO_IS_HIDDEN, WECO_TABLE_NAME, WECO_DESCR1, WECO_LAYER, WECO_MACRO"
        queryString += " From WECO_OBJECT_TABLENAMES ORDER BY WECO_TABLE_NAME "

        RichTextBox1.AppendText(queryString)

        Try
            myOleDbConnection.ConnectionString = m_connStr
            ' If opening fails, the grid setup is skipped through CloseDataBase.
            myOleDbConnection.Open()
            ' Now there's a live connection to the database
        Catch myException As Exception
            ' Something went wrong.
            MessageBox.Show(myException.Message, "Beim Öffnen der Datenbank ist ein Fehler aufgetreten.")
            GoTo CloseDataBase
        End Try

        Try
            myOleDbSelectCommand.Connection = myOleDbConnection
            myOleDbSelectCommand.CommandText = queryString
            myOleDbDataAdapter.SelectCommand = myOleDbSelectCommand
            ' The table is added under this name, and adding it a second time raises a
            ' duplicate-name error, so FillData can run only once per form.
            m_fillStr = "WECO_OBJECT_TABLENAMES"

            ' Add a table for the object classes to the DataSet.
            myDataSet.Tables.Add(m_fillStr)

            ' Adapt the schema of the data table to the current state of the database.
            myOleDbDataAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
            ' AddWithKey together with FillSchema takes the column types and the primary key from
            ' the database before Fill loads the rows.
            myOleDbDataAdapter.FillSchema(myDataSet, SchemaType.Mapped, m_fillStr)

            myOleDbDataAdapter.Fill(myDataSet, m_fillStr)

            ' Bind the data table to the grid.
            DataGridView1.DataSource = myDataSet
            DataGridView1.DataMember = m_fillStr
            DataGridView1.AutoSize = True

            ' Grid columns follow the SELECT order: 0 flag, 1 table name, 2 description, 3 layer,
            ' 4 macro.
            DataGridView1.Columns(0).HeaderText = "Ausblenden"
            WECOISHIDDENDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewCheckBoxColumn()
            Me.WECOISHIDDENDataGridViewTextBoxColumn.DataPropertyName = "WECO_IS_HIDDEN"
            Me.WECOISHIDDENDataGridViewTextBoxColumn.HeaderText = "Ausblenden"
            Me.WECOISHIDDENDataGridViewTextBoxColumn.Name = "WECOISHIDDENDataGridViewTextBoxColumn"
            Me.WECOISHIDDENDataGridViewTextBoxColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
            Me.WECOISHIDDENDataGridViewTextBoxColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
            DataGridView1.Columns.RemoveAt(0)
            DataGridView1.Columns.Insert(0, Me.WECOISHIDDENDataGridViewTextBoxColumn)

            DataGridView1.Columns(1).HeaderText = "Objektklasse"
            ' The table name is the key in both UPDATE statements of Button1_Click, so it is kept
            ' from being edited.
            DataGridView1.Columns(1).[ReadOnly] = True
            DataGridView1.Columns(2).HeaderText = "Klasse - Bescheibung"
            DataGridView1.Columns(3).HeaderText = "Layer"
            DataGridView1.Columns(4).HeaderText = "Macro"
            DataGridView1.Columns(0).Width = 80
            DataGridView1.Columns(1).Width = 180
            DataGridView1.Columns(2).Width = 180
            DataGridView1.Columns(3).Width = 154
            DataGridView1.Columns(4).Width = DataGridView1.Columns(3).Width

        Catch myException As Exception
            ' Something went wrong.
            MessageBox.Show(myException.Message, "Beim Füllen der Liste ist ein Fehler aufgetreten.")
        End Try

' Reached after success, after a fill failure and after an open failure, so the connection is
' always closed and no cell stays selected.
CloseDataBase:
        Try
            myOleDbConnection.Close()
        Catch Exc As Exception
            MessageBox.Show(Exc.Message, "CloseDataBase")
        End Try

        DataGridView1.Refresh()
        DataGridView1.ClearSelection()
        DataGridView1.CurrentCell = Nothing ' Selektierte Zelle rausnehmen
    End Sub

    ''' <summary>
    ''' Overwrites the result file with the code on the first line and "..." on the second; Button4
    ''' writes 0 and a completed save writes 2.
    ''' </summary>
    Private Sub WriteTempData(ByVal kenner As Integer)
        If m_tmpPath.Length < 1 Then
            Return
        End If
        Using writer As System.IO.StreamWriter = New System.IO.StreamWriter(m_tmpPath)
            writer.Write(kenner)
            writer.Write(System.Environment.NewLine)
            writer.Write("...")
            writer.Close()
        End Using


    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        WriteTempData(0)
        Me.Close()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Update in DB: In zwei Tabellen ( WECO_OBJECTS, WECO_OBJECT_TABLENAMES)
        ' An WECO_IS_HIDDEN in 1 oder 0 ändern

        Dim cmd As New OleDbCommand()
        Dim queryString As String
        Dim chkStr As String
        Dim str As String
        Dim chr As Integer
        Dim len As Integer
        Dim tmpRow As DataGridViewRow
        Dim myCommandBuilder As New OleDbCommandBuilder(myOleDbDataAdapter)

        Try
            myOleDbConnection.Open()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Beim Öffnen der Datenbank ist ein Fehler aufgetreten.")
            Return
        End Try

        For Each tmpRow In DataGridView1.Rows
            ' Cell 1 holds the table name. A trailing NUL character is removed, so "ROADS"+Chr(0)
            ' becomes "ROADS", while one-character names are left unchanged. If the value is
            ' Nothing, Length throws; that error is swallowed and an empty name is bound instead.
            chkStr = CStr(tmpRow.Cells(1).Value)
            Try
                len = chkStr.Length - 1
                If len > 0 Then
                    chr = Asc(chkStr.Chars(len))
                    If chr = 0 Then
                        chkStr = chkStr.Remove(len, 1)
                    End If
                End If
            Catch ex As Exception

            End Try
            queryString = "Update WECO_OBJECTS SET WECO_IS_HIDDEN = "
            ' The flag's text goes straight into the SQL, for example True or False from the
            ' checkbox; a DBNull cell gives empty text and so becomes 0.
            str = tmpRow.Cells(0).Value.ToString()
            If str.Length < 1 Then
                str = "0"
            End If
            queryString += str
            queryString += " WHERE (WECO_TABLE_NAME = ?)"

            Try
                cmd.Connection = myOleDbConnection
                cmd.CommandText = queryString
                ' The command is reused for every row, so its old parameter has to be cleared; OLE
                ' DB binds the ? placeholder by position, not by the @tableName name.
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@tableName", If(chkStr, ""))
                cmd.ExecuteNonQuery()
            Catch Exc As Exception
                ' On failure the loop stops, and rows already written keep their changes because
                ' no transaction wraps the updates.
                myOleDbConnection.Close()
                queryString += System.Environment.NewLine
                queryString += Exc.Message
                MessageBox.Show(queryString, "WECO_OBJECTS")
                Return
            End Try

            ' The same flag is written to the table list so that both tables agree.
            queryString = "Update WECO_OBJECT_TABLENAMES SET WECO_IS_HIDDEN = "
            str = tmpRow.Cells(0).Value.ToString()
            If str.Length < 1 Then
                str = "0"
            End If
            queryString += str
            queryString += " WHERE (WECO_TABLE_NAME = ?)"

            Try
                cmd.Connection = myOleDbConnection
                cmd.CommandText = queryString
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@tableName", If(chkStr, ""))
                cmd.ExecuteNonQuery()
            Catch Exc As Exception
                myOleDbConnection.Close()
                queryString += System.Environment.NewLine
                queryString += Exc.Message
                MessageBox.Show(queryString, "WECO_OBJECT_TABLENAMES")
                Return
            End Try

        Next

        Try
            myOleDbConnection.Close()
        Catch Exc As Exception
            MessageBox.Show(Exc.Message, "CloseDataBase")
        End Try

        ' Code 2 in the result file marks a completed save.
        WriteTempData(2)
        Close()

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' Closes the form without writing the result file.
        Close()
    End Sub

    ''' <summary>
    ''' Sets the flag of every row to wie and selects all rows; CurrentCell ends on the last row,
    ''' and RefreshEdit redraws the cell being edited so its checkbox shows the new value.
    ''' </summary>
    Public Sub SelectAll(ByVal wie As Boolean)
        Dim tmpRow As DataGridViewRow

        DataGridView1.ClearSelection()

        For Each tmpRow In DataGridView1.Rows
            tmpRow.Selected = True
            tmpRow.Cells(0).Value = wie
            DataGridView1.CurrentCell = tmpRow.Cells(0)
        Next

        DataGridView1.RefreshEdit()

    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        ' Clears every flag.
        SelectAll(False)
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        ' Sets every flag.
        SelectAll(True)
    End Sub

End Class
