<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fConfSinottici
    Inherits ClassiBase.fCollPlus

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fConfSinottici))
        Me.dgwSinottici = New System.Windows.Forms.DataGridView
        Me.Nome_Sinottico = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn
        CType(Me.dgwSinottici, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgwSinottici
        '
        Me.dgwSinottici.AllowUserToAddRows = False
        Me.dgwSinottici.AllowUserToDeleteRows = False
        Me.dgwSinottici.AllowUserToResizeRows = False
        Me.dgwSinottici.ColumnHeadersHeight = 25
        Me.dgwSinottici.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgwSinottici.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Nome_Sinottico, Me.Column1})
        Me.dgwSinottici.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgwSinottici.Location = New System.Drawing.Point(0, 49)
        Me.dgwSinottici.MultiSelect = False
        Me.dgwSinottici.Name = "dgwSinottici"
        Me.dgwSinottici.ReadOnly = True
        Me.dgwSinottici.RowHeadersVisible = False
        Me.dgwSinottici.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgwSinottici.Size = New System.Drawing.Size(529, 180)
        Me.dgwSinottici.TabIndex = 3
        '
        'Nome_Sinottico
        '
        Me.Nome_Sinottico.HeaderText = "Nome Sinottico"
        Me.Nome_Sinottico.Name = "Nome_Sinottico"
        Me.Nome_Sinottico.ReadOnly = True
        Me.Nome_Sinottico.Width = 200
        '
        'Column1
        '
        Me.Column1.HeaderText = "Immagine"
        Me.Column1.Name = "Column1"
        Me.Column1.ReadOnly = True
        Me.Column1.Width = 300
        '
        'fConfSinottici
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(529, 251)
        Me.Controls.Add(Me.dgwSinottici)
        Me.CopiaVisible = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MenuText = "Sinottici"
        Me.Name = "fConfSinottici"
        Me.Text = "Configurazione Sinottici"
        Me.Controls.SetChildIndex(Me.dgwSinottici, 0)
        CType(Me.dgwSinottici, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dgwSinottici As System.Windows.Forms.DataGridView
    Friend WithEvents Nome_Sinottico As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn

End Class
