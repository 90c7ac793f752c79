<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fNuovoSinottico
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.tsComandi = New System.Windows.Forms.ToolStrip
        Me.tsbLabel = New System.Windows.Forms.ToolStripButton
        Me.tsbButton = New System.Windows.Forms.ToolStripButton
        Me.tsbWebCam = New System.Windows.Forms.ToolStripButton
        Me.tsbElimina = New System.Windows.Forms.ToolStripButton
        Me.tsbCopia = New System.Windows.Forms.ToolStripButton
        Me.tsbIncolla = New System.Windows.Forms.ToolStripButton
        Me.tsbAnnulla = New System.Windows.Forms.ToolStripButton
        Me.tsbImmagine = New System.Windows.Forms.ToolStripButton
        Me.pnlNome = New System.Windows.Forms.Panel
        Me.lblNome = New System.Windows.Forms.Label
        Me.txtNome = New System.Windows.Forms.TextBox
        Me.pnlPulsanti = New System.Windows.Forms.Panel
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnAnnulla = New System.Windows.Forms.Button
        Me.pgProprieta = New System.Windows.Forms.PropertyGrid
        Me.pnlSinottico = New System.Windows.Forms.Panel
        Me.ofdImmagine = New System.Windows.Forms.OpenFileDialog
        Me.tsComandi.SuspendLayout()
        Me.pnlNome.SuspendLayout()
        Me.pnlPulsanti.SuspendLayout()
        Me.SuspendLayout()
        '
        'tsComandi
        '
        Me.tsComandi.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbLabel, Me.tsbButton, Me.tsbWebCam, Me.tsbElimina, Me.tsbCopia, Me.tsbIncolla, Me.tsbAnnulla, Me.tsbImmagine})
        Me.tsComandi.Name = "tsComandi"
        Me.tsbLabel.Name = "tsbLabel"
        Me.tsbLabel.Text = "Label"
        Me.tsbButton.Name = "tsbButton"
        Me.tsbButton.Text = "Button"
        Me.tsbWebCam.Name = "tsbWebCam"
        Me.tsbWebCam.Text = "WebCam"
        Me.tsbElimina.Name = "tsbElimina"
        Me.tsbElimina.Text = "Elimina"
        Me.tsbCopia.Name = "tsbCopia"
        Me.tsbCopia.Text = "Copia"
        Me.tsbIncolla.Name = "tsbIncolla"
        Me.tsbIncolla.Text = "Incolla"
        Me.tsbAnnulla.Name = "tsbAnnulla"
        Me.tsbAnnulla.Text = "Annulla"
        Me.tsbImmagine.Name = "tsbImmagine"
        Me.tsbImmagine.Text = "Sfondo..."
        '
        'pnlNome
        '
        Me.pnlNome.Controls.Add(Me.txtNome)
        Me.pnlNome.Controls.Add(Me.lblNome)
        Me.pnlNome.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlNome.Name = "pnlNome"
        Me.pnlNome.Size = New System.Drawing.Size(900, 30)
        Me.lblNome.AutoSize = True
        Me.lblNome.Location = New System.Drawing.Point(8, 8)
        Me.lblNome.Name = "lblNome"
        Me.lblNome.Text = "Nome"
        Me.txtNome.Location = New System.Drawing.Point(60, 5)
        Me.txtNome.MaxLength = 50
        Me.txtNome.Name = "txtNome"
        Me.txtNome.Size = New System.Drawing.Size(300, 20)
        '
        'pnlPulsanti
        '
        Me.pnlPulsanti.Controls.Add(Me.btnOK)
        Me.pnlPulsanti.Controls.Add(Me.btnAnnulla)
        Me.pnlPulsanti.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlPulsanti.Name = "pnlPulsanti"
        Me.pnlPulsanti.Size = New System.Drawing.Size(900, 36)
        Me.btnOK.Location = New System.Drawing.Point(8, 6)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Text = "OK"
        Me.btnAnnulla.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnAnnulla.Location = New System.Drawing.Point(90, 6)
        Me.btnAnnulla.Name = "btnAnnulla"
        Me.btnAnnulla.Text = "Annulla"
        '
        'pgProprieta
        '
        Me.pgProprieta.Dock = System.Windows.Forms.DockStyle.Right
        Me.pgProprieta.Name = "pgProprieta"
        Me.pgProprieta.Size = New System.Drawing.Size(260, 500)
        '
        'pnlSinottico
        '
        Me.pnlSinottico.AutoScroll = True
        Me.pnlSinottico.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.pnlSinottico.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlSinottico.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSinottico.Name = "pnlSinottico"
        '
        'ofdImmagine
        '
        Me.ofdImmagine.Filter = "Immagini|*.bmp;*.jpg;*.jpeg;*.png;*.gif|Tutti i file|*.*"
        '
        'fNuovoSinottico
        '
        Me.CancelButton = Me.btnAnnulla
        Me.ClientSize = New System.Drawing.Size(900, 600)
        Me.Controls.Add(Me.pnlSinottico)
        Me.Controls.Add(Me.pgProprieta)
        Me.Controls.Add(Me.pnlPulsanti)
        Me.Controls.Add(Me.pnlNome)
        Me.Controls.Add(Me.tsComandi)
        Me.Name = "fNuovoSinottico"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Sinottico"
        Me.tsComandi.ResumeLayout(False)
        Me.pnlNome.ResumeLayout(False)
        Me.pnlNome.PerformLayout()
        Me.pnlPulsanti.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tsComandi As System.Windows.Forms.ToolStrip
    Friend WithEvents tsbLabel As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbWebCam As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbElimina As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbCopia As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbIncolla As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbAnnulla As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbImmagine As System.Windows.Forms.ToolStripButton
    Friend WithEvents pnlNome As System.Windows.Forms.Panel
    Friend WithEvents lblNome As System.Windows.Forms.Label
    Friend WithEvents txtNome As System.Windows.Forms.TextBox
    Friend WithEvents pnlPulsanti As System.Windows.Forms.Panel
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnAnnulla As System.Windows.Forms.Button
    Friend WithEvents pgProprieta As System.Windows.Forms.PropertyGrid
    Friend WithEvents pnlSinottico As System.Windows.Forms.Panel
    Friend WithEvents ofdImmagine As System.Windows.Forms.OpenFileDialog

End Class
