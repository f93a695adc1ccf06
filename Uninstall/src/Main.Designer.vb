<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Main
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
        Me.Label1 = New System.Windows.Forms.Label
        Me.ButUninstall = New System.Windows.Forms.Button
        Me.TBpath = New System.Windows.Forms.TextBox
        Me.CB2 = New System.Windows.Forms.CheckBox
        Me.Butopen = New System.Windows.Forms.Button
        Me.TB = New System.Windows.Forms.TextBox
        Me.PB = New System.Windows.Forms.ProgressBar
        Me.CB1 = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(226, 39)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Please exit all RegToy's program" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "RegToy will be uninstalled from follo" & _
            "wing folder"
        '
        'ButUninstall
        '
        Me.ButUninstall.Location = New System.Drawing.Point(150, 127)
        Me.ButUninstall.Name = "ButUninstall"
        Me.ButUninstall.Size = New System.Drawing.Size(75, 23)
        Me.ButUninstall.TabIndex = 1
        Me.ButUninstall.Text = "Uninstall"
        Me.ButUninstall.UseVisualStyleBackColor = True
        '
        'TBpath
        '
        Me.TBpath.BackColor = System.Drawing.Color.White
        Me.TBpath.Location = New System.Drawing.Point(12, 51)
        Me.TBpath.Name = "TBpath"
        Me.TBpath.ReadOnly = True
        Me.TBpath.Size = New System.Drawing.Size(313, 20)
        Me.TBpath.TabIndex = 3
        '
        'CB2
        '
        Me.CB2.AutoSize = True
        Me.CB2.Location = New System.Drawing.Point(15, 81)
        Me.CB2.Name = "CB2"
        Me.CB2.Size = New System.Drawing.Size(310, 17)
        Me.CB2.TabIndex = 4
        Me.CB2.Text = "Delete all RegToy's settings ( include Wallpaper.exe cache )"
        Me.CB2.UseVisualStyleBackColor = True
        '
        'Butopen
        '
        Me.Butopen.Location = New System.Drawing.Point(332, 49)
        Me.Butopen.Name = "Butopen"
        Me.Butopen.Size = New System.Drawing.Size(50, 23)
        Me.Butopen.TabIndex = 5
        Me.Butopen.Text = "Open"
        Me.Butopen.UseVisualStyleBackColor = True
        '
        'TB
        '
        Me.TB.BackColor = System.Drawing.SystemColors.Window
        Me.TB.Location = New System.Drawing.Point(118, 167)
        Me.TB.Multiline = True
        Me.TB.Name = "TB"
        Me.TB.ReadOnly = True
        Me.TB.Size = New System.Drawing.Size(244, 50)
        Me.TB.TabIndex = 7
        Me.TB.WordWrap = False
        '
        'PB
        '
        Me.PB.Location = New System.Drawing.Point(15, 184)
        Me.PB.Name = "PB"
        Me.PB.Size = New System.Drawing.Size(80, 10)
        Me.PB.Step = 1
        Me.PB.TabIndex = 8
        '
        'CB1
        '
        Me.CB1.AutoSize = True
        Me.CB1.Location = New System.Drawing.Point(15, 104)
        Me.CB1.Name = "CB1"
        Me.CB1.Size = New System.Drawing.Size(286, 17)
        Me.CB1.TabIndex = 9
        Me.CB1.Text = "Delete all files in above folder ( include all backup files )"
        Me.CB1.UseVisualStyleBackColor = True
        '
        'Main
        '
        Me.AcceptButton = Me.ButUninstall
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(394, 224)
        Me.Controls.Add(Me.CB1)
        Me.Controls.Add(Me.PB)
        Me.Controls.Add(Me.TB)
        Me.Controls.Add(Me.Butopen)
        Me.Controls.Add(Me.CB2)
        Me.Controls.Add(Me.TBpath)
        Me.Controls.Add(Me.ButUninstall)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "Main"
        Me.Text = "RegToy Unintall"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents ButUninstall As System.Windows.Forms.Button
    Private WithEvents TBpath As System.Windows.Forms.TextBox
    Private WithEvents CB2 As System.Windows.Forms.CheckBox
    Private WithEvents Butopen As System.Windows.Forms.Button
    Private WithEvents TB As System.Windows.Forms.TextBox
    Private WithEvents PB As System.Windows.Forms.ProgressBar
    Private WithEvents CB1 As System.Windows.Forms.CheckBox

End Class
