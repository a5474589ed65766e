' Loads drawing rows (path, two descriptions, user, ID) from an OLE DB table into a grid,
' preselects the row whose ID arrives on the command line, and writes a chosen description onto
' the reference attachments of drawings opened in MicroStation. Form1_Load fills the public fields
' from positional arguments or built-in defaults, then calls FillData, which displays them through
' ShowInfo, queries the table and selects the matching row. Entering a grid cell copies that row's
' path into TextBox1, which ChangeRefs reads as the drawing to open. Button1 runs ChangeRefs for
' that one path, Button3 runs it for each row path, and ChangeRefs matches every attachment's file
' path against all grid rows.
Imports System.Data.OleDb
Imports MicroStationDGN

Public Class Form1
    ''' <summary>
    ''' Connection string, optionally filled from the first command-line argument; the fields below
    ''' take arguments two to six in the same order.
    ''' </summary>
    Public m_connStr As String = ""
    Public m_Table As String = ""
    Public m_TableSpace As String = ""
    Public m_action As String = ""
    Public m_actIds As String = ""
    Public m_userPara As String = ""

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim indx As Integer
        indx = 0
        ' Arguments are taken strictly by position, so an empty argument still shifts nothing;
        ' anything past the sixth falls into Case Else and is ignored.
        For Each sParam As String In My.Application.CommandLineArgs
            Select Case indx
                Case 0
                    Me.m_connStr = sParam
                Case 1
                    Me.m_Table = sParam
                Case 2
                    Me.m_TableSpace = sParam
                    ' The trailing dot lets the table space prefix the table name in the query, so
                    ' "X" becomes "X.SYVIRIO_DRAWING". An empty table space leaves the name
                    ' unqualified.
                    If Me.m_TableSpace.Length > 0 Then
                        Me.m_TableSpace = Me.m_TableSpace + "."
                    End If
                Case 3
                    Me.m_action = sParam
                Case 4
                    Me.m_actIds = sParam
                Case 5
                    Me.m_userPara = sParam

                Case Else
            End Select
            indx = indx + 1
        Next
        ' Five arguments are enough to load, leaving the user parameter empty, which ChangeRefs
        ' treats as a request for DESCR2. With fewer arguments the defaults apply only when the
        ' connection string is shorter than five characters; otherwise nothing is loaded.
        If indx >= 5 Then
            FillData()
            Exit Sub
        End If
        If Me.m_connStr.Length < 5 Then
            Me.m_connStr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=d:\\dortetor\\project\\test1\\test1.mdb"
            Me.m_Table = "SYVIRIO_DRAWING"
            Me.m_TableSpace = ""
            Me.m_action = ""
            Me.m_actIds = "SYVIRIO_DRW_ID 46 cxxxx"
            Me.m_userPara = "SYVIRIO_DESCR1"
            FillData()
        End If
    End Sub
    Sub ShowInfo()

        Dim m_eol As String = System.Environment.NewLine
        Me.RichTextBox1.Clear()
        Me.RichTextBox1.AppendText("Datenbank")
        Me.RichTextBox1.AppendText(m_eol)
        Me.RichTextBox1.AppendText(Me.m_connStr)
        Me.RichTextBox1.WordWrap = True
        Me.RichTextBox1.AppendText(m_eol)
        Me.RichTextBox1.AppendText("Tabelle    :")
        Me.RichTextBox1.AppendText(Me.m_Table)
        Me.RichTextBox1.AppendText(m_eol)
        Me.RichTextBox1.AppendText("Tablespace :")
        Me.RichTextBox1.AppendText(Me.m_TableSpace)
        Me.RichTextBox1.AppendText(m_eol)
        Me.RichTextBox1.AppendText("Aktuelle ID's")
        Me.RichTextBox1.AppendText(m_eol)
        Me.RichTextBox1.AppendText(Me.m_actIds)
        Me.RichTextBox1.AppendText(m_eol)
        Me.RichTextBox1.AppendText("Benutzerparameter :")
        Me.RichTextBox1.AppendText(Me.m_userPara)
        Me.RichTextBox1.AppendText(m_eol)

    End Sub
    ''' <summary>
    ''' Shows the parameters, reads the whole drawing table into DataGridView1, then selects the row
    ''' whose ID was passed in m_actIds.
    ''' </summary>
    Sub FillData()

        Dim ds As DataSet = New DataSet("SYVIRIO_DRAWING")
        Dim conn As OleDbConnection = New OleDbConnection()
        Dim cmd As OleDbCommand = New OleDbCommand()
        Dim da As OleDbDataAdapter = New OleDbDataAdapter()

        ShowInfo()
        Me.ListBox1.Items.Clear()
        Me.ListBox1.Items.Add("hier werden die vorhandenen Referenzen beim bearbeiten")
        Me.ListBox1.Items.Add("der aktuellen Zeichnung angezeigt")

        Dim sQuery As String
        ' The column order here fixes the cell indexes used throughout the form: 0 path, 1 DESCR1,
        ' 2 DESCR2, 3 user, 4 ID. The table name is written into the query, so m_Table does not
        ' affect it; only the table space prefix does.
        sQuery = "Select T0.SYVIRIO_PATHNAME, T0.SYVIRIO_DESCR1, T0.SYVIRIO_DESCR2, T0.SYVIRIO_ACT_USER, T0.SYVIRIO_DRW_ID "
        sQuery = sQuery + "From "
        sQuery = sQuery + Me.m_TableSpace
        sQuery = sQuery + "SYVIRIO_DRAWING T0 ORDER BY SYVIRIO_PATHNAME"
        Me.RichTextBox1.AppendText(sQuery)
        Try  'Katalog oeffnen
            conn.ConnectionString = Me.m_connStr
            conn.Open()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Beim Öffnen der Datenbank ist ein Fehler aufgetreten.")
            ' When the open fails the fill is skipped, but the close and the preselection below
            ' still run, against an empty grid.
            GoTo LeaveTry
        End Try
        Try  'Holen der Daten
            cmd.Connection = conn
            cmd.CommandText = sQuery
            da.SelectCommand = cmd
            da.Fill(ds, "SYVIRIO_DRAWING")
            'Set the new data in the data table
            DataGridView1.DataSource = ds
            DataGridView1.DataMember = "SYVIRIO_DRAWING"
            DataGridView1.AutoSize = True

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Beim Füllen der Liste ist ein Fehler aufgetreten.")
        End Try

LeaveTry:
        Try
            conn.Close()
        Catch eq2 As Exception
        End Try
        ' Clearing first means that at most the row matched below ends up selected.
        DataGridView1.ClearSelection()
        'versuchen den Eingabedatensatz zu setzen
        Dim indx As Integer
        Dim iPos As Integer
        indx = 0
        Dim sVal As String
        sVal = "SYVIRIO_DRW_ID"
        Try
            ' The ID is the text after the last "SYVIRIO_DRW_ID", trimmed and cut at the first
            ' space. For example, "SYVIRIO_DRW_ID 46 cxxxx" gives 46.
            iPos = m_actIds.LastIndexOf(sVal)
            If iPos >= 0 Then
                iPos = iPos + sVal.Length
                sVal = Me.m_actIds.Remove(0, iPos)
                sVal = sVal.Trim
                iPos = sVal.IndexOf(" ")
                If iPos >= 0 Then
                    sVal = sVal.Remove(iPos)
                End If
                ' A non-numeric token makes Convert throw; the empty catch then skips both the ID
                ' message and the row selection.
                indx = Convert.ToInt32(sVal)
            End If
            sVal = "Übergebene Zeichnungs ID"
            sVal = sVal + Convert.ToString(indx)
            RichTextBox1.AppendText(System.Environment.NewLine)
            RichTextBox1.AppendText(sVal)
            ' With no SYVIRIO_DRW_ID in the text, or an ID of 0, the grid is left with no row
            ' selected.
            If indx = 0 Then Exit Sub
            For Each row As DataGridViewRow In DataGridView1.Rows
                ' This is a late-bound comparison of the ID cell with the parsed number. The first
                ' match puts its path into TextBox1 and scrolls it into view.
                If row.Cells(4).Value = indx Then
                    Me.TextBox1.Text = row.Cells(0).Value
                    row.Selected = True
                    DataGridView1.FirstDisplayedCell = row.Cells(0)
                    Exit For
                End If
            Next

        Catch ex As Exception

        End Try

    End Sub
    Private Sub DataGridView1_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellEnter
        'initiale Aufruf nach fillData zur Initialisierung
        Dim iCurrRow As Integer = e.RowIndex
        ' Column 0 is the path, so whatever cell is entered, the row's drawing path becomes the
        ' target for ChangeRefs. Clearing the list removes the hint lines that FillData added.
        Dim F1 As String = DataGridView1.Rows.Item(iCurrRow).Cells(0).Value
        TextBox1.Text = F1
        Me.ListBox1.Items.Clear()

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ChangeRefs()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' Each row in turn becomes the TextBox1 target. A row whose path cell can't be read as
        ' text throws and is skipped by the empty catch.
        For Each row As DataGridViewRow In DataGridView1.Rows
            Try
                Dim Filename As String = row.Cells(0).Value
                If Filename.Length > 1 Then
                    Me.TextBox1.Text = Filename
                    ' The box is repainted so the current path is visible while ChangeRefs keeps
                    ' the UI thread busy.
                    Me.TextBox1.Update()
                    ChangeRefs()
                End If
            Catch eq As Exception

            End Try
        Next


    End Sub

    Private Sub ChangeRefs()
        Dim sFilename As String = TextBox1.Text
        Dim sDescr As String
        Dim sCmd As String

        Me.ListBox1.Items.Clear()
        If sFilename.Length < 2 Then
            MsgBox("Sie müssen zuerst eine Zeichnung auswählen")
            Exit Sub
        End If
        If System.IO.File.Exists(sFilename) = False Then
            Me.ListBox1.Items.Add("Zeichnung nicht vorhanden")
            Exit Sub
        End If
        ' Paths are upper-cased here and below so that comparisons ignore letter case.
        sFilename = sFilename.ToUpper()

        'MicroStation aufrufen
        Dim objMStationApplication As MicroStationDGN.Application
        Try
            ' If the COM object can't be created, the method stops before touching any drawing.
            objMStationApplication = CreateObject("MicroStationDGN.Application", "")
        Catch ex As Exception
            MsgBox("Cannot start MicroStation")
            Exit Sub
        End Try

        objMStationApplication.Visible = True
        Dim objDesignFile As MicroStationDGN.DesignFile
        Dim isActiveDesignfileOpen As Boolean = False
        Dim openNewDNgn As Boolean = True
        ' Standard Designfile just open an if not active anymore
        If objMStationApplication.HasActiveDesignFile Then
            isActiveDesignfileOpen = True
            sDescr = objMStationApplication.ActiveDesignFile.FullName
            sDescr = sDescr.ToUpper()
            ' the active designfile
            If sFilename = sDescr Then
                objDesignFile = objMStationApplication.ActiveDesignFile
                openNewDNgn = False
            Else
                objMStationApplication.ActiveDesignFile.Close()
            End If

        End If

        If openNewDNgn Then
            Try
                ' This opens the original-case text from TextBox1. A failure is swallowed here and
                ' detected by the active-file checks that follow.
                objDesignFile = objMStationApplication.OpenDesignFile(TextBox1.Text, False, MicroStationDGN.MsdV7Action.msdV7ActionAskUser)

            Catch ex_inner As Exception
            End Try
        End If

        Try
            ' If no drawing became active, the MicroStation session is ended, even one that
            ' existed before.
            If objMStationApplication.HasActiveDesignFile() = False Then
                objMStationApplication.Quit()
                Exit Sub
            End If
        Catch ex As Exception
        End Try
        objDesignFile = objMStationApplication.ActiveDesignFile
        Try
            If objDesignFile.IsActive = False Then
                objMStationApplication.Quit()
                Exit Sub
            End If
        Catch ex As Exception
        End Try

        objMStationApplication.Visible = True
        objMStationApplication.StartBusyCursor()

        'run through all references and change the descriptions

        Dim objAttachments As MicroStationDGN.Attachments
        objAttachments = objMStationApplication.ActiveModelReference.Attachments
        Dim attachment As MicroStationDGN.Attachment
        ' Only attachments of the active model are visited. Each attachment path is logged and
        ' then compared with every grid row.
        For Each attachment In objAttachments

            sFilename = attachment.DesignFile.FullName
            Me.ListBox1.Items.Add(sFilename)
            sFilename = sFilename.ToUpper()
            ' There is no Exit For, so when several rows share a path, each one rewrites the
            ' description and the last one wins.
            For Each row As DataGridViewRow In DataGridView1.Rows

                Try
                    Dim GsFilename As String = row.Cells(0).Value()
                    GsFilename = GsFilename.ToUpper()
                    If sFilename = GsFilename Then ' gefunden
                        Try
                            ' Any user parameter other than SYVIRIO_DESCR1 takes DESCR2.
                            If Me.m_userPara = "SYVIRIO_DESCR1" Then
                                sDescr = row.Cells(1).Value()
                            Else
                                sDescr = row.Cells(2).Value()
                            End If
                        Catch ex As Exception
                            ' A description cell that can't be read as a string, such as a
                            ' database null, results in an empty description.
                            sDescr = ""
                        End Try

                        ' The old description is captured before the assignment so that the log
                        ' line shows the change from old to new.
                        GsFilename = attachment.LogicalDescription
                        sCmd = "Found in Database: Set "
                        sCmd = sCmd + GsFilename
                        sCmd = sCmd + " To "
                        sCmd = sCmd + sDescr
                        attachment.LogicalDescription = sDescr
                        Me.ListBox1.Items.Add(sCmd)
                        ' Rewrite stores the changed attachment in the design file, and Save below
                        ' persists the file.
                        attachment.Rewrite()

                    End If

                Catch eq As Exception
                End Try


            Next
        Next
        objMStationApplication.StopBusyCursor()
        objDesignFile.Save()

        Dim inputQueue = objMStationApplication.CadInputQueue
        ' After saving, a key-in is queued to load the MDL application named in the string.
        inputQueue.SendKeyin("mdl load solrevoRefUpdate")

        ' The session is left open whenever a drawing was active on entry, even if that drawing
        ' was closed above and a different one opened. Otherwise the drawing is closed and
        ' MicroStation quits.
        If isActiveDesignfileOpen Then
        Else
            objDesignFile.Close()
            objMStationApplication.Quit()
        End If

    End Sub


End Class
