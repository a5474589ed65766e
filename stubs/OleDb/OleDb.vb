' Replacement for the System.Data.OleDb classes that solrevoObjClass and MicRefDescr call, compiled
' into those programs on Mono only (Mono does not implement OleDb). Declared under
' Global.System.Data.OleDb it takes precedence over System.Data's types; the work is handed to
' Mono.Data.Sqlite: the connection string's Data Source is the database file, the provider part is
' ignored, and "?" parameters bind by position as with OLE DB.
Imports System.Data.Common
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Friend Class OleDbConnection
        Friend ReadOnly Inner As New SqliteConnection()
        Private m_connStr As String = ""

        Public Property ConnectionString As String
            Get
                Return m_connStr
            End Get
            Set(ByVal value As String)
                m_connStr = value
            End Set
        End Property

        Public Sub Open()
            Dim builder As New DbConnectionStringBuilder()
            builder.ConnectionString = m_connStr
            Dim file As String = ""
            If builder.ContainsKey("Data Source") Then file = CStr(builder("Data Source"))
            ' A missing file gives a FileNotFoundException in this stub, while
            ' OleDbConnection.Open throws an OleDbException.
            If Not IO.File.Exists(file) Then
                Throw New IO.FileNotFoundException("Die Datenbank '" & file & "' wurde nicht gefunden.", file)
            End If
            ' An already open connection is closed and opened again here, while
            ' OleDbConnection.Open throws InvalidOperationException when the connection is already
            ' open.
            Inner.Close()
            Inner.ConnectionString = "Data Source=" & file & ";Version=3"
            Inner.Open()
        End Sub

        Public Sub Close()
            Inner.Close()
        End Sub
    End Class

    Friend Class OleDbParameterCollection
        Friend ReadOnly Inner As SqliteParameterCollection

        Friend Sub New(ByVal cmd As SqliteCommand)
            Inner = cmd.Parameters
        End Sub

        Public Sub Clear()
            Inner.Clear()
        End Sub

        ' The name is not used: OLE DB binds "?" placeholders by position.
        Public Function AddWithValue(ByVal parameterName As String, ByVal value As Object) As SqliteParameter
            Dim p As New SqliteParameter()
            p.Value = value
            Inner.Add(p)
            Return p
        End Function
    End Class

    Friend Class OleDbCommand
        Friend ReadOnly Inner As New SqliteCommand()
        Private m_conn As OleDbConnection
        Public ReadOnly Parameters As New OleDbParameterCollection(Inner)

        Public Property Connection As OleDbConnection
            Get
                Return m_conn
            End Get
            Set(ByVal value As OleDbConnection)
                m_conn = value
                ' Setting Nothing throws a NullReferenceException here, while
                ' OleDbCommand.Connection accepts Nothing.
                Inner.Connection = value.Inner
            End Set
        End Property

        Public Property CommandText As String
            Get
                Return Inner.CommandText
            End Get
            Set(ByVal value As String)
                Inner.CommandText = value
            End Set
        End Property

        Public Function ExecuteNonQuery() As Integer
            Return Inner.ExecuteNonQuery()
        End Function
    End Class

    Friend Class OleDbDataAdapter
        Friend ReadOnly Inner As New SqliteDataAdapter()
        Private m_select As OleDbCommand

        Public Property SelectCommand As OleDbCommand
            Get
                Return m_select
            End Get
            Set(ByVal value As OleDbCommand)
                m_select = value
                Inner.SelectCommand = value.Inner
            End Set
        End Property

        Public Property MissingSchemaAction As MissingSchemaAction
            Get
                Return Inner.MissingSchemaAction
            End Get
            Set(ByVal value As MissingSchemaAction)
                Inner.MissingSchemaAction = value
            End Set
        End Property

        Public Function FillSchema(ByVal dataSet As DataSet, ByVal schemaType As SchemaType, ByVal srcTable As String) As DataTable()
            Return Inner.FillSchema(dataSet, schemaType, srcTable)
        End Function

        Public Function Fill(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
            Return Inner.Fill(dataSet, srcTable)
        End Function

        Public Function Update(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
            Return Inner.Update(dataSet, srcTable)
        End Function
    End Class

    ''' <summary>Builds the adapter's insert, update and delete commands from its select command.</summary>
    Friend Class OleDbCommandBuilder
        Friend ReadOnly Inner As SqliteCommandBuilder

        Public Sub New(ByVal adapter As OleDbDataAdapter)
            Inner = New SqliteCommandBuilder(adapter.Inner)
        End Sub
    End Class

End Namespace
