Imports Mono.Data.Sqlite

''' <summary>A database made from db/schema.sql in a fresh folder, for the database programs.</summary>
Public Class Database
    Implements IDisposable

    ''' <summary>
    ''' A GUID-named folder under the temp path per instance keeps tests apart. File lies inside it,
    ''' so Dispose removes it as well.
    ''' </summary>
    Public ReadOnly Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "db" & Guid.NewGuid().ToString("N"))
    Public ReadOnly File As String = IO.Path.Combine(Folder, "solrevo.db")

    Public Sub New()
        IO.Directory.CreateDirectory(Folder)
        ' schema.sql is read from the test binaries' folder, and construction fails if it is not
        ' there.
        Execute(IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "schema.sql")))
    End Sub

    Public ReadOnly Property ConnectionString As String
        Get
            ' The Jet provider part is what the programs receive. The OleDb stub ignores it and
            ' uses only Data Source.
            Return "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & File
        End Get
    End Property

    Public Sub Execute(ByVal sql As String, ByVal ParamArray values() As Object)
        ' Each call opens and closes its own connection, so nothing stays open while the program
        ' under test writes.
        Using conn As New SqliteConnection("Data Source=" & File & ";Version=3")
            conn.Open()
            Using cmd As New SqliteCommand(sql, conn)
                For Each v As Object In values
                    ' The parameters have no names, so they bind by position to the "?"
                    ' placeholders in the order the values are given.
                    cmd.Parameters.Add(New SqliteParameter() With {.Value = v})
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>The first column of every row the query gives, as text.</summary>
    Public Function Column(ByVal sql As String) As List(Of String)
        Dim result As New List(Of String)
        Using conn As New SqliteConnection("Data Source=" & File & ";Version=3")
            conn.Open()
            Using cmd As New SqliteCommand(sql, conn), reader = cmd.ExecuteReader()
                While reader.Read()
                    ' Convert.ToString turns every value into text, so tests compare strings such
                    ' as "True". DBNull becomes "".
                    result.Add(Convert.ToString(reader.GetValue(0)))
                End While
            End Using
        End Using
        Return result
    End Function

    ''' <summary>Adds an object class to both tables.</summary>
    Public Sub AddClass(ByVal name As String, ByVal hidden As Boolean, ByVal rmbId As Integer)
        ' The description is "Klasse " plus the name, the layer is "L_" plus the name, and the
        ' macro is empty. The same hidden flag and room id go into both tables, so they start in
        ' step.
        Execute("INSERT INTO WECO_OBJECT_TABLENAMES (WECO_TABLE_NAME, WECO_DESCR1, WECO_LAYER, WECO_MACRO, WECO_IS_HIDDEN, WECO_RMB_ID) VALUES (?, ?, ?, ?, ?, ?)",
                name, "Klasse " & name, "L_" & name, "", hidden, rmbId)
        Execute("INSERT INTO WECO_OBJECTS (WECO_TABLE_NAME, WECO_IS_HIDDEN, WECO_RMB_ID) VALUES (?, ?, ?)", name, hidden, rmbId)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Deletes the folder recursively, together with the database and any result files the
        ' programs wrote there.
        IO.Directory.Delete(Folder, True)
    End Sub
End Class
