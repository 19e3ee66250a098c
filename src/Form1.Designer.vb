<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.Pgb_Progresss = New System.Windows.Forms.ProgressBar()
        Me.lbl_Info = New System.Windows.Forms.Label()
        Me.lbl_Status = New System.Windows.Forms.Label()
        Me.Txt_Status = New System.Windows.Forms.TextBox()
        Me.btnStartInstal = New System.Windows.Forms.Button()
        Me.btnSelectLocationServicetool = New System.Windows.Forms.Button()
        Me.lblInstalLocationText = New System.Windows.Forms.Label()
        Me.ckbCreatedShortcutServicetool = New System.Windows.Forms.CheckBox()
        Me.lblInstalLocation = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 186)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(39, 13)
        Me.Label2.TabIndex = 24
        Me.Label2.Text = "Label2"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(263, 186)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(39, 13)
        Me.Label1.TabIndex = 23
        Me.Label1.Text = "Label1"
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(12, 165)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(536, 18)
        Me.ProgressBar1.TabIndex = 22
        '
        'Pgb_Progresss
        '
        Me.Pgb_Progresss.Location = New System.Drawing.Point(12, 136)
        Me.Pgb_Progresss.Name = "Pgb_Progresss"
        Me.Pgb_Progresss.Size = New System.Drawing.Size(536, 23)
        Me.Pgb_Progresss.TabIndex = 21
        Me.Pgb_Progresss.Visible = False
        '
        'lbl_Info
        '
        Me.lbl_Info.AutoSize = True
        Me.lbl_Info.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_Info.Location = New System.Drawing.Point(238, 110)
        Me.lbl_Info.Name = "lbl_Info"
        Me.lbl_Info.Size = New System.Drawing.Size(14, 16)
        Me.lbl_Info.TabIndex = 20
        Me.lbl_Info.Text = ".."
        '
        'lbl_Status
        '
        Me.lbl_Status.AutoSize = True
        Me.lbl_Status.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_Status.Location = New System.Drawing.Point(12, 110)
        Me.lbl_Status.Name = "lbl_Status"
        Me.lbl_Status.Size = New System.Drawing.Size(14, 16)
        Me.lbl_Status.TabIndex = 19
        Me.lbl_Status.Text = ".."
        '
        'Txt_Status
        '
        Me.Txt_Status.Location = New System.Drawing.Point(12, 206)
        Me.Txt_Status.Multiline = True
        Me.Txt_Status.Name = "Txt_Status"
        Me.Txt_Status.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.Txt_Status.Size = New System.Drawing.Size(536, 312)
        Me.Txt_Status.TabIndex = 18
        '
        'btnStartInstal
        '
        Me.btnStartInstal.Location = New System.Drawing.Point(12, 9)
        Me.btnStartInstal.Name = "btnStartInstal"
        Me.btnStartInstal.Size = New System.Drawing.Size(97, 23)
        Me.btnStartInstal.TabIndex = 25
        Me.btnStartInstal.Text = "Start installeren"
        Me.btnStartInstal.UseVisualStyleBackColor = True
        '
        'btnSelectLocationServicetool
        '
        Me.btnSelectLocationServicetool.Location = New System.Drawing.Point(117, 9)
        Me.btnSelectLocationServicetool.Name = "btnSelectLocationServicetool"
        Me.btnSelectLocationServicetool.Size = New System.Drawing.Size(143, 23)
        Me.btnSelectLocationServicetool.TabIndex = 26
        Me.btnSelectLocationServicetool.Text = "Selecteer installeer locatie"
        Me.btnSelectLocationServicetool.UseVisualStyleBackColor = True
        '
        'lblInstalLocationText
        '
        Me.lblInstalLocationText.AutoSize = True
        Me.lblInstalLocationText.Location = New System.Drawing.Point(13, 41)
        Me.lblInstalLocationText.Name = "lblInstalLocationText"
        Me.lblInstalLocationText.Size = New System.Drawing.Size(137, 13)
        Me.lblInstalLocationText.TabIndex = 27
        Me.lblInstalLocationText.Text = "Installeer locatie servicetool"
        '
        'ckbCreatedShortcutServicetool
        '
        Me.ckbCreatedShortcutServicetool.AutoSize = True
        Me.ckbCreatedShortcutServicetool.Checked = True
        Me.ckbCreatedShortcutServicetool.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ckbCreatedShortcutServicetool.Location = New System.Drawing.Point(266, 13)
        Me.ckbCreatedShortcutServicetool.Name = "ckbCreatedShortcutServicetool"
        Me.ckbCreatedShortcutServicetool.Size = New System.Drawing.Size(121, 17)
        Me.ckbCreatedShortcutServicetool.TabIndex = 28
        Me.ckbCreatedShortcutServicetool.Text = "Maak snelkoppeling"
        Me.ckbCreatedShortcutServicetool.UseVisualStyleBackColor = True
        '
        'lblInstalLocation
        '
        Me.lblInstalLocation.Location = New System.Drawing.Point(13, 63)
        Me.lblInstalLocation.Name = "lblInstalLocation"
        Me.lblInstalLocation.Size = New System.Drawing.Size(535, 36)
        Me.lblInstalLocation.TabIndex = 29
        Me.lblInstalLocation.Text = """"""
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(560, 530)
        Me.Controls.Add(Me.lblInstalLocation)
        Me.Controls.Add(Me.ckbCreatedShortcutServicetool)
        Me.Controls.Add(Me.lblInstalLocationText)
        Me.Controls.Add(Me.btnSelectLocationServicetool)
        Me.Controls.Add(Me.btnStartInstal)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.Pgb_Progresss)
        Me.Controls.Add(Me.lbl_Info)
        Me.Controls.Add(Me.lbl_Status)
        Me.Controls.Add(Me.Txt_Status)
        Me.Name = "Form1"
        Me.Text = "AzureBootloader"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents Pgb_Progresss As System.Windows.Forms.ProgressBar
    Friend WithEvents lbl_Info As System.Windows.Forms.Label
    Friend WithEvents lbl_Status As System.Windows.Forms.Label
    Friend WithEvents Txt_Status As System.Windows.Forms.TextBox
    Friend WithEvents btnStartInstal As System.Windows.Forms.Button
    Friend WithEvents btnSelectLocationServicetool As System.Windows.Forms.Button
    Friend WithEvents lblInstalLocationText As System.Windows.Forms.Label
    Friend WithEvents ckbCreatedShortcutServicetool As System.Windows.Forms.CheckBox
    Friend WithEvents lblInstalLocation As System.Windows.Forms.Label

End Class
