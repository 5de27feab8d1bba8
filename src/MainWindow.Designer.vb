<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainWindow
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainWindow))
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.StatusToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ManualToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AfisareLicentaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LicentaTrialFaraCloudToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LoguriToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.VerificareRaspunsBonToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OprireDriverToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PorturiSerialeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.txtIesire = New System.Windows.Forms.TextBox()
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusToolStripMenuItem, Me.ManualToolStripMenuItem, Me.LoguriToolStripMenuItem, Me.VerificareRaspunsBonToolStripMenuItem, Me.OprireDriverToolStripMenuItem, Me.PorturiSerialeToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(784, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'StatusToolStripMenuItem
        '
        Me.StatusToolStripMenuItem.Name = "StatusToolStripMenuItem"
        Me.StatusToolStripMenuItem.Size = New System.Drawing.Size(51, 20)
        Me.StatusToolStripMenuItem.Text = "Status"
        '
        'ManualToolStripMenuItem
        '
        Me.ManualToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AfisareLicentaToolStripMenuItem, Me.LicentaTrialFaraCloudToolStripMenuItem})
        Me.ManualToolStripMenuItem.Name = "ManualToolStripMenuItem"
        Me.ManualToolStripMenuItem.Size = New System.Drawing.Size(59, 20)
        Me.ManualToolStripMenuItem.Text = "Manual"
        '
        'AfisareLicentaToolStripMenuItem
        '
        Me.AfisareLicentaToolStripMenuItem.Name = "AfisareLicentaToolStripMenuItem"
        Me.AfisareLicentaToolStripMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.AfisareLicentaToolStripMenuItem.Text = "Afisare licenta"
        '
        'LicentaTrialFaraCloudToolStripMenuItem
        '
        Me.LicentaTrialFaraCloudToolStripMenuItem.Name = "LicentaTrialFaraCloudToolStripMenuItem"
        Me.LicentaTrialFaraCloudToolStripMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.LicentaTrialFaraCloudToolStripMenuItem.Text = "Licenta trial fara Cloud"
        '
        'LoguriToolStripMenuItem
        '
        Me.LoguriToolStripMenuItem.Name = "LoguriToolStripMenuItem"
        Me.LoguriToolStripMenuItem.Size = New System.Drawing.Size(51, 20)
        Me.LoguriToolStripMenuItem.Text = "Loguri"
        '
        'VerificareRaspunsBonToolStripMenuItem
        '
        Me.VerificareRaspunsBonToolStripMenuItem.Name = "VerificareRaspunsBonToolStripMenuItem"
        Me.VerificareRaspunsBonToolStripMenuItem.Size = New System.Drawing.Size(150, 20)
        Me.VerificareRaspunsBonToolStripMenuItem.Text = "Verificare raspuns bon..."
        '
        'OprireDriverToolStripMenuItem
        '
        Me.OprireDriverToolStripMenuItem.Name = "OprireDriverToolStripMenuItem"
        Me.OprireDriverToolStripMenuItem.Size = New System.Drawing.Size(88, 20)
        Me.OprireDriverToolStripMenuItem.Text = "Oprire driver"
        '
        'PorturiSerialeToolStripMenuItem
        '
        Me.PorturiSerialeToolStripMenuItem.Name = "PorturiSerialeToolStripMenuItem"
        Me.PorturiSerialeToolStripMenuItem.Size = New System.Drawing.Size(98, 20)
        Me.PorturiSerialeToolStripMenuItem.Text = "Porturi seriale"
        '
        'txtIesire
        '
        Me.txtIesire.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtIesire.Font = New System.Drawing.Font("Courier New", 9.0!)
        Me.txtIesire.Location = New System.Drawing.Point(0, 24)
        Me.txtIesire.Multiline = True
        Me.txtIesire.Name = "txtIesire"
        Me.txtIesire.ReadOnly = True
        Me.txtIesire.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtIesire.Size = New System.Drawing.Size(784, 437)
        Me.txtIesire.TabIndex = 1
        Me.txtIesire.WordWrap = False
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.Icon = CType(resources.GetObject("NotifyIcon1.Icon"), System.Drawing.Icon)
        Me.NotifyIcon1.Text = "WelnoRix"
        Me.NotifyIcon1.Visible = True
        '
        'MainWindow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 461)
        Me.Controls.Add(Me.txtIesire)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "MainWindow"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "WelnoRix"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As MenuStrip
    Friend WithEvents txtIesire As TextBox
    Friend WithEvents NotifyIcon1 As NotifyIcon
    Friend WithEvents StatusToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ManualToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents AfisareLicentaToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents LicentaTrialFaraCloudToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents LoguriToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents VerificareRaspunsBonToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents OprireDriverToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents PorturiSerialeToolStripMenuItem As ToolStripMenuItem
End Class
