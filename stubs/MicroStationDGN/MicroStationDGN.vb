' Plain stand-in for the MicroStation automation library that MicRefDescr drives (not a CAD), with
' only the members it calls. A design file is a text file, one reference attachment a line:
' attached file path, a tab, logical description. CadInputQueue.SendKeyin writes the key-in to
' standard output.
Imports System.Collections.Generic
Imports System.IO
Imports System.Runtime.InteropServices

Namespace MicroStationDGN

    Public Enum MsdV7Action
        msdV7ActionAskUser = 0
    End Enum

    <ProgId("MicroStationDGN.Application")>
    Public Class Application
        Private m_active As DesignFile
        Public Property Visible As Boolean
        Public ReadOnly Property CadInputQueue As New CadInputQueue()

        Public ReadOnly Property HasActiveDesignFile As Boolean
            Get
                Return m_active IsNot Nothing AndAlso m_active.IsActive
            End Get
        End Property

        Public ReadOnly Property ActiveDesignFile As DesignFile
            Get
                If Not HasActiveDesignFile Then Throw New COMException("Keine aktive Zeichnung")
                Return m_active
            End Get
        End Property

        Public ReadOnly Property ActiveModelReference As ModelReference
            Get
                Return New ModelReference(ActiveDesignFile)
            End Get
        End Property

        ''' <summary>Loads the design file and makes it the active one; the active file before is closed.</summary>
        Public Function OpenDesignFile(ByVal DesignFileName As String, Optional ByVal ReadOnly_ As Boolean = False, Optional ByVal V7Action As MsdV7Action = MsdV7Action.msdV7ActionAskUser) As DesignFile
            ' ReadOnly_ and V7Action are ignored here, so the file is always loaded for writing,
            ' while MicroStation opens the file read-only when asked to.
            Dim file As New DesignFile(DesignFileName)
            file.Load()
            If m_active IsNot Nothing Then m_active.Close()
            m_active = file
            Return file
        End Function

        ''' <summary>
        ''' Does nothing in this stub, while MicroStation shows its busy cursor.
        ''' </summary>
        Public Sub StartBusyCursor()
        End Sub

        Public Sub StopBusyCursor()
        End Sub

        Public Sub Quit()
            If m_active IsNot Nothing Then m_active.Close()
            m_active = Nothing
            Visible = False
        End Sub
    End Class

    Public Class DesignFile
        Private ReadOnly m_attachments As New List(Of Attachment)
        Public ReadOnly Property FullName As String
        Public ReadOnly Property IsActive As Boolean

        Public Sub New(ByVal path As String)
            FullName = path
        End Sub

        Friend ReadOnly Property AttachmentList As List(Of Attachment)
            Get
                Return m_attachments
            End Get
        End Property

        Friend Sub Load()
            m_attachments.Clear()
            For Each line As String In File.ReadAllLines(FullName)
                If line.Trim().Length = 0 Then Continue For
                Dim parts() As String = line.Split(ControlChars.Tab)
                m_attachments.Add(New Attachment(parts(0), If(parts.Length > 1, parts(1), "")))
            Next
            _IsActive = True
        End Sub

        ''' <summary>Writes the attachments as they were last rewritten back to the file.</summary>
        Public Sub Save()
            Dim lines As New List(Of String)
            For Each a As Attachment In m_attachments
                lines.Add(a.DesignFile.FullName & ControlChars.Tab & a.StoredDescription)
            Next
            File.WriteAllLines(FullName, lines)
        End Sub

        Public Sub Close()
            _IsActive = False
        End Sub
    End Class

    Public Class ModelReference
        Public ReadOnly Property Attachments As Attachments

        Friend Sub New(ByVal file As DesignFile)
            Attachments = New Attachments(file.AttachmentList)
        End Sub
    End Class

    Public Class Attachments
        Implements IEnumerable

        Private ReadOnly m_list As List(Of Attachment)

        Friend Sub New(ByVal list As List(Of Attachment))
            m_list = list
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_list.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class Attachment
        Public ReadOnly Property DesignFile As DesignFile
        ''' <summary>The description as changed; Rewrite stores it in the design file.</summary>
        Public Property LogicalDescription As String
        Friend StoredDescription As String

        Friend Sub New(ByVal path As String, ByVal description As String)
            DesignFile = New DesignFile(path)
            LogicalDescription = description
            StoredDescription = description
        End Sub

        Public Sub Rewrite()
            StoredDescription = LogicalDescription
        End Sub
    End Class

    Public Class CadInputQueue
        Public Sub SendKeyin(ByVal Keyin As String)
            Console.WriteLine("Keyin: " & Keyin)
        End Sub
    End Class

End Namespace
