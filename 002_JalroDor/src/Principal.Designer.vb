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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lbStatusLeitor = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.lbMensagem = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.lbCNPJ = New System.Windows.Forms.Label()
        Me.lbPorta = New System.Windows.Forms.Label()
        Me.cbPorta = New System.Windows.Forms.ComboBox()
        Me.cbStopBits = New System.Windows.Forms.ComboBox()
        Me.cbDataBits = New System.Windows.Forms.ComboBox()
        Me.cbParity = New System.Windows.Forms.ComboBox()
        Me.cbBaudRate = New System.Windows.Forms.ComboBox()
        Me.label5 = New System.Windows.Forms.Label()
        Me.label4 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnSalvar = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtUrlConcentrador = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtTimer = New System.Windows.Forms.TextBox()
        Me.pbConfiguracoes = New System.Windows.Forms.PictureBox()
        Me.TimerHide = New System.Windows.Forms.Timer(Me.components)
        Me.lbStatusServidor = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.lbVersao = New System.Windows.Forms.Label()
        Me.TimerClear = New System.Windows.Forms.Timer(Me.components)
        Me.txtCNPJ = New System.Windows.Forms.MaskedTextBox()
        Me.lbLeitoresHomologados = New System.Windows.Forms.Label()
        Me.TimerClose = New System.Windows.Forms.Timer(Me.components)
        Me.cbGeraLog = New System.Windows.Forms.CheckBox()
        Me.cbPermiteExecutarNovamente = New System.Windows.Forms.CheckBox()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbConfiguracoes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(129, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(142, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Status de conexão do leitor: "
        '
        'lbStatusLeitor
        '
        Me.lbStatusLeitor.AutoSize = True
        Me.lbStatusLeitor.Location = New System.Drawing.Point(294, 20)
        Me.lbStatusLeitor.Name = "lbStatusLeitor"
        Me.lbStatusLeitor.Size = New System.Drawing.Size(74, 13)
        Me.lbStatusLeitor.TabIndex = 1
        Me.lbStatusLeitor.Text = "Conectando..."
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(277, 45)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(148, 140)
        Me.PictureBox1.TabIndex = 2
        Me.PictureBox1.TabStop = False
        '
        'lbMensagem
        '
        Me.lbMensagem.Font = New System.Drawing.Font("Microsoft Sans Serif", 25.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbMensagem.Location = New System.Drawing.Point(12, 36)
        Me.lbMensagem.Name = "lbMensagem"
        Me.lbMensagem.Size = New System.Drawing.Size(259, 161)
        Me.lbMensagem.TabIndex = 3
        Me.lbMensagem.Text = "Clique na imagem para iniciar"
        Me.lbMensagem.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Timer1
        '
        Me.Timer1.Interval = 50
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.BalloonTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.NotifyIcon1.BalloonTipText = "Aguardando leitura do  Qr Code "
        Me.NotifyIcon1.BalloonTipTitle = "Leitor de Qr Code Ativado"
        Me.NotifyIcon1.Icon = CType(resources.GetObject("NotifyIcon1.Icon"), System.Drawing.Icon)
        Me.NotifyIcon1.Text = "Dois cliques para reabrir tela"
        Me.NotifyIcon1.Visible = True
        '
        'lbCNPJ
        '
        Me.lbCNPJ.AutoSize = True
        Me.lbCNPJ.Location = New System.Drawing.Point(14, 205)
        Me.lbCNPJ.Name = "lbCNPJ"
        Me.lbCNPJ.Size = New System.Drawing.Size(37, 13)
        Me.lbCNPJ.TabIndex = 5
        Me.lbCNPJ.Text = "CNPJ:"
        '
        'lbPorta
        '
        Me.lbPorta.AutoSize = True
        Me.lbPorta.Location = New System.Drawing.Point(14, 232)
        Me.lbPorta.Name = "lbPorta"
        Me.lbPorta.Size = New System.Drawing.Size(35, 13)
        Me.lbPorta.TabIndex = 6
        Me.lbPorta.Text = "Porta:"
        '
        'cbPorta
        '
        Me.cbPorta.FormattingEnabled = True
        Me.cbPorta.Location = New System.Drawing.Point(56, 229)
        Me.cbPorta.Name = "cbPorta"
        Me.cbPorta.Size = New System.Drawing.Size(76, 21)
        Me.cbPorta.TabIndex = 7
        '
        'cbStopBits
        '
        Me.cbStopBits.FormattingEnabled = True
        Me.cbStopBits.Location = New System.Drawing.Point(238, 256)
        Me.cbStopBits.Name = "cbStopBits"
        Me.cbStopBits.Size = New System.Drawing.Size(76, 21)
        Me.cbStopBits.TabIndex = 34
        '
        'cbDataBits
        '
        Me.cbDataBits.FormattingEnabled = True
        Me.cbDataBits.Items.AddRange(New Object() {"7", "8", "9"})
        Me.cbDataBits.Location = New System.Drawing.Point(398, 229)
        Me.cbDataBits.Name = "cbDataBits"
        Me.cbDataBits.Size = New System.Drawing.Size(76, 21)
        Me.cbDataBits.TabIndex = 33
        '
        'cbParity
        '
        Me.cbParity.FormattingEnabled = True
        Me.cbParity.Location = New System.Drawing.Point(56, 256)
        Me.cbParity.Name = "cbParity"
        Me.cbParity.Size = New System.Drawing.Size(76, 21)
        Me.cbParity.TabIndex = 32
        '
        'cbBaudRate
        '
        Me.cbBaudRate.FormattingEnabled = True
        Me.cbBaudRate.Items.AddRange(New Object() {"300", "600", "1200", "2400", "4800", "9600", "14400", "28800", "36000", "115200"})
        Me.cbBaudRate.Location = New System.Drawing.Point(238, 229)
        Me.cbBaudRate.Name = "cbBaudRate"
        Me.cbBaudRate.Size = New System.Drawing.Size(76, 21)
        Me.cbBaudRate.TabIndex = 31
        '
        'label5
        '
        Me.label5.AutoSize = True
        Me.label5.Location = New System.Drawing.Point(14, 259)
        Me.label5.Name = "label5"
        Me.label5.Size = New System.Drawing.Size(33, 13)
        Me.label5.TabIndex = 30
        Me.label5.Text = "Parity"
        '
        'label4
        '
        Me.label4.AutoSize = True
        Me.label4.Location = New System.Drawing.Point(184, 259)
        Me.label4.Name = "label4"
        Me.label4.Size = New System.Drawing.Size(48, 13)
        Me.label4.TabIndex = 29
        Me.label4.Text = "Stop bits"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(344, 232)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(49, 13)
        Me.Label2.TabIndex = 28
        Me.Label2.Text = "Data bits"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(179, 232)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(53, 13)
        Me.Label3.TabIndex = 27
        Me.Label3.Text = "Baud rate"
        '
        'btnSalvar
        '
        Me.btnSalvar.Location = New System.Drawing.Point(399, 202)
        Me.btnSalvar.Name = "btnSalvar"
        Me.btnSalvar.Size = New System.Drawing.Size(76, 23)
        Me.btnSalvar.TabIndex = 35
        Me.btnSalvar.Text = "Salvar"
        Me.btnSalvar.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(14, 289)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(99, 13)
        Me.Label6.TabIndex = 37
        Me.Label6.Text = "URL Concentrador:"
        '
        'txtUrlConcentrador
        '
        Me.txtUrlConcentrador.Location = New System.Drawing.Point(119, 286)
        Me.txtUrlConcentrador.Name = "txtUrlConcentrador"
        Me.txtUrlConcentrador.Size = New System.Drawing.Size(355, 20)
        Me.txtUrlConcentrador.TabIndex = 36
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(338, 259)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(55, 13)
        Me.Label7.TabIndex = 39
        Me.Label7.Text = "Timer (ms)"
        '
        'txtTimer
        '
        Me.txtTimer.Location = New System.Drawing.Point(398, 256)
        Me.txtTimer.Name = "txtTimer"
        Me.txtTimer.Size = New System.Drawing.Size(76, 20)
        Me.txtTimer.TabIndex = 38
        '
        'pbConfiguracoes
        '
        Me.pbConfiguracoes.Image = CType(resources.GetObject("pbConfiguracoes.Image"), System.Drawing.Image)
        Me.pbConfiguracoes.Location = New System.Drawing.Point(447, 160)
        Me.pbConfiguracoes.Name = "pbConfiguracoes"
        Me.pbConfiguracoes.Size = New System.Drawing.Size(35, 33)
        Me.pbConfiguracoes.TabIndex = 40
        Me.pbConfiguracoes.TabStop = False
        '
        'TimerHide
        '
        Me.TimerHide.Enabled = True
        Me.TimerHide.Interval = 1000
        '
        'lbStatusServidor
        '
        Me.lbStatusServidor.AutoSize = True
        Me.lbStatusServidor.Location = New System.Drawing.Point(294, 4)
        Me.lbStatusServidor.Name = "lbStatusServidor"
        Me.lbStatusServidor.Size = New System.Drawing.Size(74, 13)
        Me.lbStatusServidor.TabIndex = 42
        Me.lbStatusServidor.Text = "Conectando..."
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(129, 4)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(159, 13)
        Me.Label9.TabIndex = 41
        Me.Label9.Text = "Status de conexão do Servidor: "
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(439, 4)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(43, 13)
        Me.Label8.TabIndex = 44
        Me.Label8.Text = "Versão:"
        '
        'lbVersao
        '
        Me.lbVersao.AutoSize = True
        Me.lbVersao.Location = New System.Drawing.Point(450, 20)
        Me.lbVersao.Name = "lbVersao"
        Me.lbVersao.Size = New System.Drawing.Size(31, 13)
        Me.lbVersao.TabIndex = 43
        Me.lbVersao.Text = "3.2.9"
        '
        'TimerClear
        '
        Me.TimerClear.Interval = 1000
        '
        'txtCNPJ
        '
        Me.txtCNPJ.Location = New System.Drawing.Point(56, 202)
        Me.txtCNPJ.Mask = "00,000,000/0000-00"
        Me.txtCNPJ.Name = "txtCNPJ"
        Me.txtCNPJ.Size = New System.Drawing.Size(337, 20)
        Me.txtCNPJ.TabIndex = 45
        '
        'lbLeitoresHomologados
        '
        Me.lbLeitoresHomologados.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbLeitoresHomologados.Location = New System.Drawing.Point(3, 332)
        Me.lbLeitoresHomologados.Name = "lbLeitoresHomologados"
        Me.lbLeitoresHomologados.Size = New System.Drawing.Size(478, 18)
        Me.lbLeitoresHomologados.TabIndex = 46
        Me.lbLeitoresHomologados.Text = "Leitores Homologados: DataLogic QuickScan QD2400,  Honeywell 1450g e Zebra DS220" & _
            "0"
        Me.lbLeitoresHomologados.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TimerClose
        '
        Me.TimerClose.Interval = 200
        '
        'cbGeraLog
        '
        Me.cbGeraLog.AutoSize = True
        Me.cbGeraLog.Location = New System.Drawing.Point(17, 312)
        Me.cbGeraLog.Name = "cbGeraLog"
        Me.cbGeraLog.Size = New System.Drawing.Size(70, 17)
        Me.cbGeraLog.TabIndex = 47
        Me.cbGeraLog.Text = "Gera Log"
        Me.cbGeraLog.UseVisualStyleBackColor = True
        '
        'cbPermiteExecutarNovamente
        '
        Me.cbPermiteExecutarNovamente.AutoSize = True
        Me.cbPermiteExecutarNovamente.Location = New System.Drawing.Point(93, 312)
        Me.cbPermiteExecutarNovamente.Name = "cbPermiteExecutarNovamente"
        Me.cbPermiteExecutarNovamente.Size = New System.Drawing.Size(161, 17)
        Me.cbPermiteExecutarNovamente.TabIndex = 48
        Me.cbPermiteExecutarNovamente.Text = "Permite executar novamente"
        Me.cbPermiteExecutarNovamente.UseVisualStyleBackColor = True
        '
        'Principal
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 351)
        Me.Controls.Add(Me.cbPermiteExecutarNovamente)
        Me.Controls.Add(Me.cbGeraLog)
        Me.Controls.Add(Me.lbLeitoresHomologados)
        Me.Controls.Add(Me.txtCNPJ)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.lbVersao)
        Me.Controls.Add(Me.lbStatusServidor)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.pbConfiguracoes)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtTimer)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtUrlConcentrador)
        Me.Controls.Add(Me.btnSalvar)
        Me.Controls.Add(Me.cbStopBits)
        Me.Controls.Add(Me.cbDataBits)
        Me.Controls.Add(Me.cbParity)
        Me.Controls.Add(Me.cbBaudRate)
        Me.Controls.Add(Me.label5)
        Me.Controls.Add(Me.label4)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cbPorta)
        Me.Controls.Add(Me.lbPorta)
        Me.Controls.Add(Me.lbCNPJ)
        Me.Controls.Add(Me.lbMensagem)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.lbStatusLeitor)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(500, 234)
        Me.Name = "Principal"
        Me.ShowIcon = False
        Me.Text = "Leitura de QrCode"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbConfiguracoes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lbStatusLeitor As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents lbMensagem As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents lbCNPJ As System.Windows.Forms.Label
    Friend WithEvents lbPorta As System.Windows.Forms.Label
    Friend WithEvents cbPorta As System.Windows.Forms.ComboBox
    Private WithEvents cbStopBits As System.Windows.Forms.ComboBox
    Private WithEvents cbDataBits As System.Windows.Forms.ComboBox
    Private WithEvents cbParity As System.Windows.Forms.ComboBox
    Private WithEvents cbBaudRate As System.Windows.Forms.ComboBox
    Private WithEvents label5 As System.Windows.Forms.Label
    Private WithEvents label4 As System.Windows.Forms.Label
    Private WithEvents Label2 As System.Windows.Forms.Label
    Private WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnSalvar As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtUrlConcentrador As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtTimer As System.Windows.Forms.TextBox
    Friend WithEvents pbConfiguracoes As System.Windows.Forms.PictureBox
    Friend WithEvents TimerHide As System.Windows.Forms.Timer
    Friend WithEvents lbStatusServidor As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents lbVersao As System.Windows.Forms.Label
    Friend WithEvents TimerClear As System.Windows.Forms.Timer
    Friend WithEvents txtCNPJ As System.Windows.Forms.MaskedTextBox
    Friend WithEvents lbLeitoresHomologados As System.Windows.Forms.Label
    Friend WithEvents TimerClose As System.Windows.Forms.Timer
    Friend WithEvents cbGeraLog As System.Windows.Forms.CheckBox
    Friend WithEvents cbPermiteExecutarNovamente As System.Windows.Forms.CheckBox

End Class
