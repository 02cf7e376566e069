Public Class CommandLineTests
    ''' <summary>
    ''' Runs the built program under Mono with the arguments and waits for it to exit by itself.
    ''' </summary>
    Private Shared Sub RunProgram(ParamArray args() As String)
        Dim exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SDF2XML.exe")
        Using program = Process.Start("mono", """" & exe & """ """ & String.Join(""" """, args) & """")
            Assert.True(program.WaitForExit(60000))
        End Using
    End Sub

    <Fact>
    Sub ConvertsWithoutTheDialogAndExits()
        Dim sdf = SampleCopy()
        Dim xml = sdf & ".out.xml"
        RunProgram(sdf, xml, "2")
        Assert.Equal("P002", XDocument.Load(xml).<RAS2GIS>.<Header>.<Profiles>.<Profile>(1).@ID)
        ' A path to no file exits and writes nothing, not even the default output beside it.
        RunProgram(sdf & ".none.sdf", "2")
        Assert.False(File.Exists(sdf & ".none.xml"))
    End Sub
End Class
