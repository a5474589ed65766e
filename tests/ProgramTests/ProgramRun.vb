Imports System.Reflection
Imports System.Threading

''' <summary>
''' Runs a program as its user starts it: its Main with the given arguments on a thread of its own,
''' under Xvfb. Message boxes are answered with OK and their texts collected.
''' </summary>
Public Class ProgramRun
    Public ReadOnly Messages As New List(Of String)
    Private m_main As Form
    Private ReadOnly m_program As Assembly
    Private ReadOnly m_thread As Thread
    Private m_error As Exception

    Public Sub New(ByVal program As Assembly, ByVal ParamArray args() As String)
        m_program = program
        m_thread = New Thread(Sub()
                                  Try
                                      AppDomain.CurrentDomain.ExecuteAssembly(program.Location, args)
                                  Catch ex As Exception
                                      m_error = ex
                                  End Try
                              End Sub)
        m_thread.SetApartmentState(ApartmentState.STA)
        m_thread.IsBackground = True
        m_thread.Start()
    End Sub

    ''' <summary>The program's main form, once it shows.</summary>
    Public ReadOnly Property MainForm As Form
        Get
            If m_main Is Nothing Then
                m_main = WaitFor(Function() OpenForm(m_program))
                Run(Sub()
                    End Sub)
            End If
            Return m_main
        End Get
    End Property

    ''' <summary>A visible form of the given assembly, or Nothing.</summary>
    Public Shared Function OpenForm(ByVal program As Assembly) As Form
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f.GetType().Assembly Is program AndAlso f.Visible Then Return f
        Next
        Return Nothing
    End Function

    ''' <summary>Waits until found gives a value, answering message boxes meanwhile.</summary>
    Public Function WaitFor(Of T As Class)(ByVal found As Func(Of T), Optional ByVal seconds As Integer = 20) As T
        Dim until As DateTime = DateTime.Now.AddSeconds(seconds)
        Do
            AnswerMessageBoxes()
            Dim r As T = found()
            If r IsNot Nothing Then Return r
            If m_error IsNot Nothing Then Throw New Exception("program failed", m_error)
            If DateTime.Now > until Then
                Throw New TimeoutException("open: " & String.Join(", ", Application.OpenForms.Cast(Of Form).Select(Function(f) f.GetType().Name & " " & f.Text)) &
                                           "; messages: " & String.Join(" | ", Messages))
            End If
            Thread.Sleep(50)
        Loop
    End Function

    Public Sub AnswerMessageBoxes()
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f.GetType().Name = "MessageBoxForm" AndAlso f.Visible Then
                Dim text As Object = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)
                SyncLock Messages
                    Messages.Add(f.Text & ": " & CStr(text))
                End SyncLock
                f.Invoke(Sub() f.Close())
            End If
        Next
    End Sub

    ''' <summary>Runs action on the program's thread and answers message boxes until it is done.</summary>
    Public Sub Run(ByVal action As Action)
        Dim r As IAsyncResult = MainForm.BeginInvoke(action)
        WaitFor(Function() If(r.IsCompleted, "", Nothing))
        MainForm.EndInvoke(r)
    End Sub

    Public Function Control(Of T As Control)(ByVal name As String) As T
        Return CType(MainForm.Controls.Find(name, True)(0), T)
    End Function

    Public Sub Click(ByVal name As String)
        Run(Sub() Control(Of Button)(name).PerformClick())
    End Sub

    ''' <summary>True once the program has ended (its main form closed).</summary>
    Public Function Ended() As Boolean
        Return WaitFor(Function() If(m_thread.IsAlive, Nothing, "")) IsNot Nothing
    End Function

    Public Sub Close()
        If m_thread.IsAlive Then
            MainForm.BeginInvoke(Sub() MainForm.Close())
            Ended()
        End If
    End Sub
End Class
