''' <summary>
''' Converts an SDF file to XML through a clsSDF2XML instance, either straight from command-line
''' arguments or through the form. When arguments are present, Load sets the converter's SDF and XML
''' paths and a class number, runs the conversion and ends the process before the form is shown.
''' Otherwise the user picks an SDF file, the XML path is derived from it, and OK hands both paths
''' to the converter with class 0.
''' </summary>
Public Class frmSDF2XML
    Private clsConvert As clsSDF2XML
    Private tt As New ToolTip
   
    Private Sub frmSDF2XML_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim sCommandLine As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Application.CommandLineArgs
        Dim nClass As Integer
        Dim nLoop As Integer

        clsConvert = New clsSDF2XML
        With tt
            .AutoPopDelay = 5000
            .InitialDelay = 100
            .ReshowDelay = 10
            .ShowAlways = True
            .SetToolTip(cmdSelectSDF, "Select RAS Export SDF File")
            .SetToolTip(cmdOK, "Convert the RASExport.SDF file to XML")
            .SetToolTip(cmdClose, "Close")
        End With
        If sCommandLine.Count > 0 Then
            nClass = 0
            For nLoop = 0 To sCommandLine.Count - 1
                Select Case nLoop
                    Case 0 'SDF file
                        clsConvert.SetSDF = sCommandLine(0)
                        ' The default output is the SDF path with its extension swapped, so
                        ' run.sdf gives run.xml.
                        clsConvert.SetXML = System.IO.Path.ChangeExtension(sCommandLine(0), "xml")
                    Case 1 'XML or class number
                        ' Length decides the meaning: a one-character argument such as "3" is read
                        ' as class 3, while anything longer, even "12", replaces the XML path.
                        If Len(sCommandLine(1)) > 1 Then
                            clsConvert.SetXML = sCommandLine(1)
                        Else
                            ' TryParse sets nClass to 0 when the text is not a number.
                            Integer.TryParse(sCommandLine(1), nClass)
                        End If
                    Case 2 'class number
                        ' A third argument overrides any class number read from the second.
                        Integer.TryParse(sCommandLine(2), nClass)
                End Select
            Next
            'convert file
            clsConvert.ConvertSDF2XML(nClass)
            'only convert file and exit, do not display form
            End
        End If

    End Sub

    Private Sub cmdSelectSDF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSelectSDF.Click
        With dlgOpenSDF
            .Filter = "HEC-RAS GIS Export Files (*.sdf)|*.sdf"
            .FilterIndex = 1
            If .ShowDialog = DialogResult.OK Then
                txtSDF.Text = .FileName
            End If
        End With
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        clsConvert.SetSDF = txtSDF.Text
        clsConvert.SetXML = txtXML.Text
        ' The form always converts with class 0, whatever the file.
        clsConvert.ConvertSDF2XML(0)
        Me.Close()
    End Sub

    Private Sub txtSDF_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSDF.TextChanged
        ' An XML path is derived only for an existing file; otherwise the XML box and both
        ' tooltips are cleared.
        If System.IO.File.Exists(txtSDF.Text) Then
            txtXML.Text = System.IO.Path.ChangeExtension(txtSDF.Text, "xml")
            Dim sFileName As String
            ' InStrRev returns 0 when there is no backslash, so the whole text is used as the
            ' name.
            sFileName = Mid$(txtSDF.Text, InStrRev(txtSDF.Text, "\") + 1)
            tt.SetToolTip(txtSDF, "SDF: " & sFileName)
            sFileName = Mid$(txtXML.Text, InStrRev(txtXML.Text, "\") + 1)
            tt.SetToolTip(txtXML, "XML: " & sFileName)
        Else
            txtXML.Text = ""
            tt.SetToolTip(txtSDF, "")
            tt.SetToolTip(txtXML, "")
        End If
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

End Class
