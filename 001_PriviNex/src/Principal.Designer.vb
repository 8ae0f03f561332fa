<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Principal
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Principal))
        Me.lbStatus = New System.Windows.Forms.Label()
        Me.BarraProgresso = New System.Windows.Forms.ProgressBar()
        Me.TimerClose = New System.Windows.Forms.Timer(Me.components)
        Me.label1 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lbStatus
        '
        Me.lbStatus.AutoSize = True
        Me.lbStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbStatus.Location = New System.Drawing.Point(212, 39)
        Me.lbStatus.Name = "lbStatus"
        Me.lbStatus.Size = New System.Drawing.Size(419, 26)
        Me.lbStatus.TabIndex = 5
        Me.lbStatus.Text = "Aguarde! Verificando se há atualizações..."
        '
        'BarraProgresso
        '
        Me.BarraProgresso.Location = New System.Drawing.Point(40, 80)
        Me.BarraProgresso.Name = "BarraProgresso"
        Me.BarraProgresso.Size = New System.Drawing.Size(720, 63)
        Me.BarraProgresso.TabIndex = 4
        '
        'TimerClose
        '
        Me.TimerClose.Interval = 300
        '
        'label1
        '
        Me.label1.AutoSize = True
        Me.label1.Location = New System.Drawing.Point(12, 161)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(49, 13)
        Me.label1.TabIndex = 6
        Me.label1.Text = "Versão 3"
        '
        'Principal
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 183)
        Me.Controls.Add(Me.label1)
        Me.Controls.Add(Me.lbStatus)
        Me.Controls.Add(Me.BarraProgresso)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Principal"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Atualizando..."
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents lbStatus As System.Windows.Forms.Label
    Private WithEvents BarraProgresso As System.Windows.Forms.ProgressBar
    Friend WithEvents TimerClose As System.Windows.Forms.Timer
    Private WithEvents label1 As System.Windows.Forms.Label

End Class
