Imports System.Reflection

Public Class DialogTests
    <Fact>
    Sub OpensWithItsFieldsButtonsImageAndIcon()
        ' OpenDialog clears the command-line arguments first, because started with arguments the
        ' program converts without showing the form.
        Dim form = OpenDialog()
        Assert.Equal("Convert RAS Export SDF to XML", form.Text)
        Assert.Equal("RAS SDF File:", form.Controls("lblSDF").Text)
        Assert.Equal("RAS XML File:", form.Controls("lblXML").Text)
        Dim browse = CType(form.Controls("cmdSelectSDF"), Button)
        Assert.Equal(1, browse.ImageList.Images.Count)
        Assert.Equal("OpenFolder.bmp", browse.ImageList.Images.Keys(0))
        Assert.Equal(16, form.Icon.Width)
        ' The tooltip component is a non-public field, so ToolTips reaches it through reflection.
        Assert.Equal("Select RAS Export SDF File", ToolTips(form).GetToolTip(browse))
        Assert.Equal("Convert the RASExport.SDF file to XML", ToolTips(form).GetToolTip(form.Controls("cmdOK")))
        Assert.Equal("Close", ToolTips(form).GetToolTip(form.Controls("cmdClose")))
        form.Close()
    End Sub

    <Fact>
    Sub BrowsePutsTheChosenSdfInTheField()
        Dim sdf = SampleCopy()
        Dim form = OpenDialog()
        ' The open-file dialog is read through a non-public property so that its folder and filter
        ' can be checked.
        Dim dialog = CType(form.GetType().GetProperty("dlgOpenSDF", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), OpenFileDialog)
        ' Mono's dialog refuses a typed path when its remembered folder (or ~/Desktop) is missing.
        dialog.InitialDirectory = Path.GetDirectoryName(sdf)
        ' The answer must be armed before the click, because PerformClick blocks inside the modal
        ' dialog. The timer then types the path and presses Open while the dialog is shown.
        AnswerModal(sdf)
        CType(form.Controls("cmdSelectSDF"), Button).PerformClick()
        Assert.Equal("HEC-RAS GIS Export Files (*.sdf)|*.sdf", dialog.Filter)
        Assert.Equal(sdf, form.Controls("txtSDF").Text)
        form.Close()
    End Sub

    <Fact>
    Sub XmlFieldFollowsAnExistingSdfAndClearsOtherwise()
        Dim sdf = SampleCopy()
        Dim form = OpenDialog()
        ' Setting the text raises the form's change handling at once, so the XML field and
        ' tooltips are filled before the next line runs.
        form.Controls("txtSDF").Text = sdf
        Assert.Equal(Path.ChangeExtension(sdf, "xml"), form.Controls("txtXML").Text)
        Assert.Equal("SDF: " & sdf, ToolTips(form).GetToolTip(form.Controls("txtSDF")))
        Assert.Equal("XML: " & Path.ChangeExtension(sdf, "xml"), ToolTips(form).GetToolTip(form.Controls("txtXML")))
        form.Controls("txtSDF").Text = sdf & ".none"
        ' A path to no file empties the XML field and clears the SDF tooltip.
        Assert.Equal("", form.Controls("txtXML").Text)
        Assert.Equal("", ToolTips(form).GetToolTip(form.Controls("txtSDF")))
        form.Close()
    End Sub

    <Fact>
    Sub OkConvertsTheNamedFilesAndCloses()
        Dim sdf = SampleCopy()
        Dim form = OpenDialog()
        form.Controls("txtSDF").Text = sdf
        form.Controls("txtXML").Text = sdf & ".out.xml"
        ' Any modal window raised during conversion is answered with its default button, so
        ' PerformClick can return.
        AnswerModal()
        CType(form.Controls("cmdOK"), Button).PerformClick()
        Assert.True(form.IsDisposed)
        ' The output goes to the name typed in the XML field, not the default name beside the SDF.
        Assert.Contains("<StorageAreaID>Pond 1</StorageAreaID>", File.ReadAllText(sdf & ".out.xml"))
    End Sub

    <Fact>
    Sub CloseClosesWithoutConverting()
        Dim sdf = SampleCopy()
        Dim form = OpenDialog()
        form.Controls("txtSDF").Text = sdf
        CType(form.Controls("cmdClose"), Button).PerformClick()
        Assert.True(form.IsDisposed)
        Assert.False(File.Exists(Path.ChangeExtension(sdf, "xml")))
    End Sub
End Class
