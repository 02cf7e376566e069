<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSDF2XML
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSDF2XML))
        Me.dlgOpenSDF = New System.Windows.Forms.OpenFileDialog
        Me.cmdSelectSDF = New System.Windows.Forms.Button
        Me.imgList = New System.Windows.Forms.ImageList(Me.components)
        Me.txtSDF = New System.Windows.Forms.TextBox
        Me.lblSDF = New System.Windows.Forms.Label
        Me.lblXML = New System.Windows.Forms.Label
        Me.txtXML = New System.Windows.Forms.TextBox
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdClose = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'cmdSelectSDF
        '
        Me.cmdSelectSDF.FlatAppearance.BorderColor = System.Drawing.SystemColors.ButtonFace
        Me.cmdSelectSDF.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdSelectSDF.ImageIndex = 0
        Me.cmdSelectSDF.ImageList = Me.imgList
        Me.cmdSelectSDF.Location = New System.Drawing.Point(416, 18)
        Me.cmdSelectSDF.Name = "cmdSelectSDF"
        Me.cmdSelectSDF.Size = New System.Drawing.Size(26, 23)
        Me.cmdSelectSDF.TabIndex = 3
        Me.cmdSelectSDF.UseVisualStyleBackColor = False
        '
        'imgList
        '
        Me.imgList.ImageStream = CType(resources.GetObject("imgList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgList.TransparentColor = System.Drawing.Color.Magenta
        Me.imgList.Images.SetKeyName(0, "OpenFolder.bmp")
        '
        'txtSDF
        '
        Me.txtSDF.Cursor = System.Windows.Forms.Cursors.No
        Me.txtSDF.Location = New System.Drawing.Point(93, 21)
        Me.txtSDF.Name = "txtSDF"
        Me.txtSDF.Size = New System.Drawing.Size(320, 20)
        Me.txtSDF.TabIndex = 4
        '
        'lblSDF
        '
        Me.lblSDF.AutoSize = True
        Me.lblSDF.Location = New System.Drawing.Point(12, 24)
        Me.lblSDF.Name = "lblSDF"
        Me.lblSDF.Size = New System.Drawing.Size(75, 13)
        Me.lblSDF.TabIndex = 5
        Me.lblSDF.Text = "RAS SDF File:"
        '
        'lblXML
        '
        Me.lblXML.AutoSize = True
        Me.lblXML.Location = New System.Drawing.Point(12, 47)
        Me.lblXML.Name = "lblXML"
        Me.lblXML.Size = New System.Drawing.Size(76, 13)
        Me.lblXML.TabIndex = 6
        Me.lblXML.Text = "RAS XML File:"
        '
        'txtXML
        '
        Me.txtXML.Location = New System.Drawing.Point(93, 44)
        Me.txtXML.Name = "txtXML"
        Me.txtXML.Size = New System.Drawing.Size(320, 20)
        Me.txtXML.TabIndex = 7
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(257, 70)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 9
        Me.cmdOK.Text = "OK"
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(338, 70)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(75, 23)
        Me.cmdClose.TabIndex = 10
        Me.cmdClose.Text = "Close"
        '
        'frmSDF2XML
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(450, 103)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.txtXML)
        Me.Controls.Add(Me.lblXML)
        Me.Controls.Add(Me.lblSDF)
        Me.Controls.Add(Me.txtSDF)
        Me.Controls.Add(Me.cmdSelectSDF)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSDF2XML"
        Me.ShowInTaskbar = False
        Me.Text = "Convert RAS Export SDF to XML"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dlgOpenSDF As System.Windows.Forms.OpenFileDialog
    Friend WithEvents cmdSelectSDF As System.Windows.Forms.Button
    Friend WithEvents txtSDF As System.Windows.Forms.TextBox
    Friend WithEvents lblSDF As System.Windows.Forms.Label
    Friend WithEvents lblXML As System.Windows.Forms.Label
    Friend WithEvents txtXML As System.Windows.Forms.TextBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents imgList As System.Windows.Forms.ImageList

End Class
