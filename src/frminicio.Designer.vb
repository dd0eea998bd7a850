Partial Class frminicio
    Inherits System.Windows.Forms.Form

    'Form se invalida para dispose a la lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requierido por el Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTA: el Siguiente procedimiento es requerido por el Windows Form Designer
    'Puede modificarse usando el Windows Form Designer. 
    'No lo modifique usando el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frminicio))
        Me.tcFormularios = New System.Windows.Forms.TabControl()
        Me.SuspendLayout()
        '
        'tcFormularios
        '
        Me.tcFormularios.Dock = System.Windows.Forms.DockStyle.Top
        Me.tcFormularios.Location = New System.Drawing.Point(0, 0)
        Me.tcFormularios.Name = "tcFormularios"
        Me.tcFormularios.SelectedIndex = 0
        Me.tcFormularios.Size = New System.Drawing.Size(964, 24)
        Me.tcFormularios.TabIndex = 16
        Me.tcFormularios.Visible = False
        '
        'frminicio
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.White
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.ClientSize = New System.Drawing.Size(964, 560)
        Me.Controls.Add(Me.tcFormularios)
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.Name = "frminicio"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Gestión Taltatec"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)

    End Sub

    Public WithEvents tcFormularios As System.Windows.Forms.TabControl

End Class
