<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAlerta
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAlerta))
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.lblSegon = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.cmdTancarSessio = New System.Windows.Forms.Button()
        Me.cmdActualizar = New System.Windows.Forms.Button()
        Me.cmdTancar = New System.Windows.Forms.Button()
        Me.lblMissatge = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.lblPrimer = New System.Windows.Forms.Label()
        Me.timer_tancar = New System.Windows.Forms.Timer(Me.components)
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.DarkRed
        Me.Panel2.Controls.Add(Me.Panel3)
        Me.Panel2.Controls.Add(Me.Panel1)
        Me.Panel2.Controls.Add(Me.lblPrimer)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(507, 224)
        Me.Panel2.TabIndex = 5
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Panel3.Controls.Add(Me.lblSegon)
        Me.Panel3.Location = New System.Drawing.Point(4, 34)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(498, 27)
        Me.Panel3.TabIndex = 10
        '
        'lblSegon
        '
        Me.lblSegon.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSegon.ForeColor = System.Drawing.Color.White
        Me.lblSegon.Location = New System.Drawing.Point(0, 2)
        Me.lblSegon.Name = "lblSegon"
        Me.lblSegon.Size = New System.Drawing.Size(498, 24)
        Me.lblSegon.TabIndex = 0
        Me.lblSegon.Text = "ÚLTIM MINUT"
        Me.lblSegon.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.Controls.Add(Me.cmdTancarSessio)
        Me.Panel1.Controls.Add(Me.cmdActualizar)
        Me.Panel1.Controls.Add(Me.cmdTancar)
        Me.Panel1.Controls.Add(Me.lblMissatge)
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Location = New System.Drawing.Point(4, 60)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(498, 159)
        Me.Panel1.TabIndex = 9
        '
        'cmdTancarSessio
        '
        Me.cmdTancarSessio.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdTancarSessio.Location = New System.Drawing.Point(147, 125)
        Me.cmdTancarSessio.Name = "cmdTancarSessio"
        Me.cmdTancarSessio.Size = New System.Drawing.Size(169, 29)
        Me.cmdTancarSessio.TabIndex = 11
        Me.cmdTancarSessio.Text = "Finalitzar sessió"
        Me.cmdTancarSessio.UseVisualStyleBackColor = True
        '
        'cmdActualizar
        '
        Me.cmdActualizar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdActualizar.Location = New System.Drawing.Point(322, 125)
        Me.cmdActualizar.Name = "cmdActualizar"
        Me.cmdActualizar.Size = New System.Drawing.Size(170, 29)
        Me.cmdActualizar.TabIndex = 10
        Me.cmdActualizar.Text = "Actualitzar crèdit"
        Me.cmdActualizar.UseVisualStyleBackColor = True
        '
        'cmdTancar
        '
        Me.cmdTancar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdTancar.Location = New System.Drawing.Point(374, 125)
        Me.cmdTancar.Name = "cmdTancar"
        Me.cmdTancar.Size = New System.Drawing.Size(118, 29)
        Me.cmdTancar.TabIndex = 9
        Me.cmdTancar.Text = "Acceptar"
        Me.cmdTancar.UseVisualStyleBackColor = True
        '
        'lblMissatge
        '
        Me.lblMissatge.BackColor = System.Drawing.Color.White
        Me.lblMissatge.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMissatge.Location = New System.Drawing.Point(59, 12)
        Me.lblMissatge.Name = "lblMissatge"
        Me.lblMissatge.Size = New System.Drawing.Size(439, 108)
        Me.lblMissatge.TabIndex = 5
        Me.lblMissatge.Text = resources.GetString("lblMissatge.Text")
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(12, 12)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(35, 34)
        Me.PictureBox1.TabIndex = 4
        Me.PictureBox1.TabStop = False
        '
        'lblPrimer
        '
        Me.lblPrimer.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPrimer.ForeColor = System.Drawing.Color.White
        Me.lblPrimer.Location = New System.Drawing.Point(4, 6)
        Me.lblPrimer.Name = "lblPrimer"
        Me.lblPrimer.Size = New System.Drawing.Size(498, 23)
        Me.lblPrimer.TabIndex = 0
        Me.lblPrimer.Text = "FINAL DE SESSIÓ"
        Me.lblPrimer.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'timer_tancar
        '
        Me.timer_tancar.Interval = 300000
        '
        'frmAlerta
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(507, 224)
        Me.Controls.Add(Me.Panel2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAlerta"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Informació de temps restant"
        Me.TopMost = True
        Me.Panel2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents lblSegon As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents cmdTancar As System.Windows.Forms.Button
    Friend WithEvents lblMissatge As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents lblPrimer As System.Windows.Forms.Label
    Friend WithEvents cmdTancarSessio As System.Windows.Forms.Button
    Friend WithEvents cmdActualizar As System.Windows.Forms.Button
    Friend WithEvents timer_tancar As System.Windows.Forms.Timer
End Class
