<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class AppSettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.chkColorToBlack = New System.Windows.Forms.CheckBox()
        Me.chkTables = New System.Windows.Forms.CheckBox()
        Me.lblPictures = New System.Windows.Forms.Label()
        Me.cboPictures = New System.Windows.Forms.ComboBox()
        Me.chkSlideText = New System.Windows.Forms.CheckBox()
        Me.chkShowMessages = New System.Windows.Forms.CheckBox()
        Me.lblLanguage = New System.Windows.Forms.Label()
        Me.cboLanguage = New System.Windows.Forms.ComboBox()
        Me.grpFonts = New System.Windows.Forms.GroupBox()
        Me.grpLicence = New System.Windows.Forms.GroupBox()
        Me.lblCustomer = New System.Windows.Forms.Label()
        Me.btnLicence = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.grpLicence.SuspendLayout()
        Me.SuspendLayout()
        '
        'chkColorToBlack
        '
        Me.chkColorToBlack.Location = New System.Drawing.Point(12, 12)
        Me.chkColorToBlack.Name = "chkColorToBlack"
        Me.chkColorToBlack.Size = New System.Drawing.Size(460, 24)
        Me.chkColorToBlack.TabIndex = 0
        '
        'chkTables
        '
        Me.chkTables.Location = New System.Drawing.Point(12, 38)
        Me.chkTables.Name = "chkTables"
        Me.chkTables.Size = New System.Drawing.Size(460, 24)
        Me.chkTables.TabIndex = 1
        '
        'lblPictures
        '
        Me.lblPictures.Location = New System.Drawing.Point(12, 68)
        Me.lblPictures.Name = "lblPictures"
        Me.lblPictures.Size = New System.Drawing.Size(380, 21)
        Me.lblPictures.TabIndex = 2
        '
        'cboPictures
        '
        Me.cboPictures.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPictures.Items.AddRange(New Object() {"0", "1", "2"})
        Me.cboPictures.Location = New System.Drawing.Point(400, 65)
        Me.cboPictures.Name = "cboPictures"
        Me.cboPictures.Size = New System.Drawing.Size(72, 21)
        Me.cboPictures.TabIndex = 3
        '
        'chkSlideText
        '
        Me.chkSlideText.Location = New System.Drawing.Point(12, 94)
        Me.chkSlideText.Name = "chkSlideText"
        Me.chkSlideText.Size = New System.Drawing.Size(460, 24)
        Me.chkSlideText.TabIndex = 4
        '
        'chkShowMessages
        '
        Me.chkShowMessages.Location = New System.Drawing.Point(12, 120)
        Me.chkShowMessages.Name = "chkShowMessages"
        Me.chkShowMessages.Size = New System.Drawing.Size(460, 24)
        Me.chkShowMessages.TabIndex = 5
        '
        'lblLanguage
        '
        Me.lblLanguage.Location = New System.Drawing.Point(12, 153)
        Me.lblLanguage.Name = "lblLanguage"
        Me.lblLanguage.Size = New System.Drawing.Size(250, 21)
        Me.lblLanguage.TabIndex = 6
        '
        'cboLanguage
        '
        Me.cboLanguage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLanguage.Location = New System.Drawing.Point(272, 150)
        Me.cboLanguage.Name = "cboLanguage"
        Me.cboLanguage.Size = New System.Drawing.Size(200, 21)
        Me.cboLanguage.TabIndex = 7
        '
        'grpFonts
        '
        Me.grpFonts.Location = New System.Drawing.Point(12, 182)
        Me.grpFonts.Name = "grpFonts"
        Me.grpFonts.Size = New System.Drawing.Size(460, 130)
        Me.grpFonts.TabIndex = 8
        Me.grpFonts.TabStop = False
        '
        'grpLicence
        '
        Me.grpLicence.Controls.Add(Me.lblCustomer)
        Me.grpLicence.Controls.Add(Me.btnLicence)
        Me.grpLicence.Location = New System.Drawing.Point(12, 320)
        Me.grpLicence.Name = "grpLicence"
        Me.grpLicence.Size = New System.Drawing.Size(460, 60)
        Me.grpLicence.TabIndex = 9
        Me.grpLicence.TabStop = False
        '
        'lblCustomer
        '
        Me.lblCustomer.Location = New System.Drawing.Point(10, 25)
        Me.lblCustomer.Name = "lblCustomer"
        Me.lblCustomer.Size = New System.Drawing.Size(260, 21)
        Me.lblCustomer.TabIndex = 0
        '
        'btnLicence
        '
        Me.btnLicence.Location = New System.Drawing.Point(280, 20)
        Me.btnLicence.Name = "btnLicence"
        Me.btnLicence.Size = New System.Drawing.Size(170, 27)
        Me.btnLicence.TabIndex = 1
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(286, 390)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(90, 27)
        Me.btnOK.TabIndex = 10
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(382, 390)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(90, 27)
        Me.btnCancel.TabIndex = 11
        '
        'AppSettings
        '
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(484, 429)
        Me.Controls.Add(Me.chkColorToBlack)
        Me.Controls.Add(Me.chkTables)
        Me.Controls.Add(Me.lblPictures)
        Me.Controls.Add(Me.cboPictures)
        Me.Controls.Add(Me.chkSlideText)
        Me.Controls.Add(Me.chkShowMessages)
        Me.Controls.Add(Me.lblLanguage)
        Me.Controls.Add(Me.cboLanguage)
        Me.Controls.Add(Me.grpFonts)
        Me.Controls.Add(Me.grpLicence)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AppSettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.grpLicence.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents chkColorToBlack As System.Windows.Forms.CheckBox
    Friend WithEvents chkTables As System.Windows.Forms.CheckBox
    Friend WithEvents lblPictures As System.Windows.Forms.Label
    Friend WithEvents cboPictures As System.Windows.Forms.ComboBox
    Friend WithEvents chkSlideText As System.Windows.Forms.CheckBox
    Friend WithEvents chkShowMessages As System.Windows.Forms.CheckBox
    Friend WithEvents lblLanguage As System.Windows.Forms.Label
    Friend WithEvents cboLanguage As System.Windows.Forms.ComboBox
    Friend WithEvents grpFonts As System.Windows.Forms.GroupBox
    Friend WithEvents grpLicence As System.Windows.Forms.GroupBox
    Friend WithEvents lblCustomer As System.Windows.Forms.Label
    Friend WithEvents btnLicence As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
