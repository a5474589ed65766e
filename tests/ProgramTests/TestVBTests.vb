Public Class TestVBTests
    <Fact>
    Sub StartWithoutCad()
        Environment.SetEnvironmentVariable("DORTETOR_CAD_DIR", IO.Path.GetTempPath() & "nocad")
        Dim p As New ProgramRun(GetType(Test_VB.Form1).Assembly)
        Assert.Contains(p.Messages, Function(m) m.Contains("NO dortetor CAD Server running"))
        Dim list = p.Control(Of ListView)("ListViewPrjInfo")
        Assert.Equal("Eingabefaktor", list.Items(0).Text)
        p.Close()
    End Sub
End Class
