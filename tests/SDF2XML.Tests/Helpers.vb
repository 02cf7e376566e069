Imports System.Collections.ObjectModel
Imports System.Reflection
Imports Microsoft.VisualBasic.ApplicationServices

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module Helpers
    ''' <summary>
    ''' Converts the SDF text through clsSDF2XML at class 2, over an existing output when one is
    ''' given, and returns the XML text.
    ''' </summary>
    Function ConvertText(sdf As String, Optional existingXml As String = Nothing) As String
        Dim sdfPath = Path.GetTempFileName()
        Dim xmlPath = Path.ChangeExtension(sdfPath, "xml")
        File.WriteAllText(sdfPath, sdf)
        If existingXml IsNot Nothing Then File.WriteAllText(xmlPath, existingXml)
        Dim conv As New SDF2XML.clsSDF2XML
        conv.SetSDF = sdfPath
        conv.SetXML = xmlPath
        conv.ConvertSDF2XML(2)
        Return File.ReadAllText(xmlPath)
    End Function

    ''' <summary>
    ''' Copies sample.sdf to a new file of its own in the temporary folder.
    ''' </summary>
    Function SampleCopy() As String
        Dim sdf = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".sdf")
        File.Copy("sample.sdf", sdf)
        Return sdf
    End Function

    ''' <summary>
    ''' Creates and shows the dialog as the program does when it is started with no arguments.
    ''' </summary>
    Function OpenDialog() As SDF2XML.frmSDF2XML
        Dim app = GetType(SDF2XML.frmSDF2XML).Assembly.GetType("SDF2XML.My.MyProject") _
            .GetProperty("Application", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        GetType(ConsoleApplicationBase).GetProperty("InternalCommandLine", BindingFlags.NonPublic Or BindingFlags.Instance) _
            .SetValue(app, New ReadOnlyCollection(Of String)(New String() {}))
        Dim form As New SDF2XML.frmSDF2XML
        form.Show()
        Return form
    End Function

    Function ToolTips(form As SDF2XML.frmSDF2XML) As ToolTip
        Return CType(form.GetType().GetField("tt", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), ToolTip)
    End Function

    ''' <summary>
    ''' Answers the next modal window, a message box or the open-file dialog: types the text, if
    ''' any, into its focused field and presses its default button.
    ''' </summary>
    Sub AnswerModal(Optional typed As String = Nothing)
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               Dim modal = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Modal)
                               If modal Is Nothing Then Return
                               t.Stop()
                               If typed IsNot Nothing Then modal.ActiveControl.Text = typed
                               modal.AcceptButton.PerformClick()
                           End Sub
        t.Start()
    End Sub
End Module
