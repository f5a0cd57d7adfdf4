Imports System.Text
Imports System.Windows.Forms


Partial Public Class frm_Verified
    Inherits System.Windows.Forms.Form

    Public Sub New()
        _Msg = New StringBuilder()
        CantidadErrores = 0
        VERSION_PREVALIDADO = 5D
        InitializeComponent()
        ' This must run after InitializeComponent, which creates Label10 with the text "Version ".
        Me.Label10.Text &= VERSION_PREVALIDADO.ToString()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_Verified))
        Me.txtRnc = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblPeriodo = New System.Windows.Forms.Label()
        Me.txtPeriodo = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtITBIFac = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtMontoFac = New System.Windows.Forms.TextBox()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtpath = New System.Windows.Forms.TextBox()
        Me.txtOpenDialog = New System.Windows.Forms.Button()
        Me.btnVerified = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.lblTotalR = New System.Windows.Forms.Label()
        Me.lblRegAct = New System.Windows.Forms.Label()
        Me.lblErrores = New System.Windows.Forms.Label()
        Me.pgBar = New System.Windows.Forms.ProgressBar()
        Me.btnGuardar = New System.Windows.Forms.Button()
        Me.lblDetalleBarra = New System.Windows.Forms.Label()
        Me.btnVerErr = New System.Windows.Forms.Button()
        Me.txtError = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cbFormato = New System.Windows.Forms.ComboBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtPeriodoHasta = New System.Windows.Forms.TextBox()
        Me.lblG = New System.Windows.Forms.Label()
        Me.lblRet = New System.Windows.Forms.Label()
        Me.txtITBISRet = New System.Windows.Forms.TextBox()
        Me.lblTiempoDeEjecucion = New System.Windows.Forms.Label()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.tTiempoEjecucion = New System.Windows.Forms.Timer(Me.components)
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtRnc
        '
        Me.txtRnc.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRnc.Location = New System.Drawing.Point(138, 80)
        Me.txtRnc.MaxLength = 11
        Me.txtRnc.Name = "txtRnc"
        Me.txtRnc.Size = New System.Drawing.Size(183, 18)
        Me.txtRnc.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(25, 83)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(64, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "RNC/Cédula"
        '
        'lblPeriodo
        '
        Me.lblPeriodo.AutoSize = True
        Me.lblPeriodo.BackColor = System.Drawing.Color.Transparent
        Me.lblPeriodo.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPeriodo.Location = New System.Drawing.Point(25, 104)
        Me.lblPeriodo.Name = "lblPeriodo"
        Me.lblPeriodo.Size = New System.Drawing.Size(43, 13)
        Me.lblPeriodo.TabIndex = 5
        Me.lblPeriodo.Text = "Periodo"
        '
        'txtPeriodo
        '
        Me.txtPeriodo.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPeriodo.Location = New System.Drawing.Point(138, 101)
        Me.txtPeriodo.MaxLength = 6
        Me.txtPeriodo.Name = "txtPeriodo"
        Me.txtPeriodo.Size = New System.Drawing.Size(183, 18)
        Me.txtPeriodo.TabIndex = 2
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(25, 125)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(107, 13)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "Total ITBIS Facturado"
        '
        'txtITBIFac
        '
        Me.txtITBIFac.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtITBIFac.Location = New System.Drawing.Point(138, 122)
        Me.txtITBIFac.MaxLength = 12
        Me.txtITBIFac.Name = "txtITBIFac"
        Me.txtITBIFac.Size = New System.Drawing.Size(52, 18)
        Me.txtITBIFac.TabIndex = 3
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(25, 147)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(112, 13)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "Total Monto Facturado"
        '
        'txtMontoFac
        '
        Me.txtMontoFac.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMontoFac.Location = New System.Drawing.Point(138, 144)
        Me.txtMontoFac.MaxLength = 16
        Me.txtMontoFac.Name = "txtMontoFac"
        Me.txtMontoFac.Size = New System.Drawing.Size(183, 18)
        Me.txtMontoFac.TabIndex = 4
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.DefaultExt = "txt"
        Me.OpenFileDialog1.Filter = "ASCII files (*.txt)|*.txt"
        Me.OpenFileDialog1.RestoreDirectory = True
        Me.OpenFileDialog1.Title = "Seleccionar Archivo a Validar"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(25, 169)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(61, 13)
        Me.Label5.TabIndex = 13
        Me.Label5.Text = "Documento"
        '
        'txtpath
        '
        Me.txtpath.Enabled = False
        Me.txtpath.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtpath.Location = New System.Drawing.Point(138, 166)
        Me.txtpath.Name = "txtpath"
        Me.txtpath.Size = New System.Drawing.Size(155, 18)
        Me.txtpath.TabIndex = 5
        '
        'txtOpenDialog
        '
        Me.txtOpenDialog.Location = New System.Drawing.Point(297, 165)
        Me.txtOpenDialog.Name = "txtOpenDialog"
        Me.txtOpenDialog.Size = New System.Drawing.Size(24, 20)
        Me.txtOpenDialog.TabIndex = 6
        Me.txtOpenDialog.Text = "..."
        Me.txtOpenDialog.UseVisualStyleBackColor = True
        '
        'btnVerified
        '
        Me.btnVerified.Location = New System.Drawing.Point(360, 164)
        Me.btnVerified.Name = "btnVerified"
        Me.btnVerified.Size = New System.Drawing.Size(57, 23)
        Me.btnVerified.TabIndex = 7
        Me.btnVerified.Text = "Verificar"
        Me.btnVerified.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Enabled = False
        Me.btnCancel.Location = New System.Drawing.Point(422, 164)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(58, 23)
        Me.btnCancel.TabIndex = 8
        Me.btnCancel.Text = "Cancelar"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(352, 62)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(84, 13)
        Me.Label7.TabIndex = 17
        Me.Label7.Text = "Total Registro"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(352, 82)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(92, 13)
        Me.Label8.TabIndex = 18
        Me.Label8.Text = "Registro Actual"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.BackColor = System.Drawing.Color.Transparent
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(352, 103)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(47, 13)
        Me.Label9.TabIndex = 19
        Me.Label9.Text = "Errores"
        '
        'lblTotalR
        '
        Me.lblTotalR.BackColor = System.Drawing.Color.Transparent
        Me.lblTotalR.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTotalR.Location = New System.Drawing.Point(450, 62)
        Me.lblTotalR.Name = "lblTotalR"
        Me.lblTotalR.Size = New System.Drawing.Size(96, 13)
        Me.lblTotalR.TabIndex = 20
        Me.lblTotalR.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblRegAct
        '
        Me.lblRegAct.BackColor = System.Drawing.Color.Transparent
        Me.lblRegAct.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRegAct.Location = New System.Drawing.Point(450, 82)
        Me.lblRegAct.Name = "lblRegAct"
        Me.lblRegAct.Size = New System.Drawing.Size(96, 13)
        Me.lblRegAct.TabIndex = 21
        Me.lblRegAct.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblErrores
        '
        Me.lblErrores.BackColor = System.Drawing.Color.Transparent
        Me.lblErrores.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblErrores.Location = New System.Drawing.Point(450, 103)
        Me.lblErrores.Name = "lblErrores"
        Me.lblErrores.Size = New System.Drawing.Size(96, 13)
        Me.lblErrores.TabIndex = 22
        Me.lblErrores.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'pgBar
        '
        Me.pgBar.Location = New System.Drawing.Point(355, 142)
        Me.pgBar.Name = "pgBar"
        Me.pgBar.Size = New System.Drawing.Size(199, 10)
        Me.pgBar.TabIndex = 23
        '
        'btnGuardar
        '
        Me.btnGuardar.Location = New System.Drawing.Point(484, 164)
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.Size = New System.Drawing.Size(62, 23)
        Me.btnGuardar.TabIndex = 25
        Me.btnGuardar.Text = "Guardar"
        Me.btnGuardar.UseVisualStyleBackColor = True
        Me.btnGuardar.Visible = False
        '
        'lblDetalleBarra
        '
        Me.lblDetalleBarra.BackColor = System.Drawing.Color.Transparent
        Me.lblDetalleBarra.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDetalleBarra.Location = New System.Drawing.Point(355, 127)
        Me.lblDetalleBarra.Name = "lblDetalleBarra"
        Me.lblDetalleBarra.Size = New System.Drawing.Size(199, 15)
        Me.lblDetalleBarra.TabIndex = 26
        Me.lblDetalleBarra.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnVerErr
        '
        Me.btnVerErr.Location = New System.Drawing.Point(484, 164)
        Me.btnVerErr.Name = "btnVerErr"
        Me.btnVerErr.Size = New System.Drawing.Size(68, 23)
        Me.btnVerErr.TabIndex = 27
        Me.btnVerErr.Text = "Ver Errores"
        Me.btnVerErr.UseVisualStyleBackColor = True
        Me.btnVerErr.Visible = False
        '
        'txtError
        '
        Me.txtError.BackColor = System.Drawing.Color.White
        Me.txtError.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtError.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtError.Location = New System.Drawing.Point(19, 220)
        Me.txtError.Multiline = True
        Me.txtError.Name = "txtError"
        Me.txtError.ReadOnly = True
        Me.txtError.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtError.Size = New System.Drawing.Size(544, 69)
        Me.txtError.TabIndex = 28
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.BackColor = System.Drawing.Color.Transparent
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(501, 317)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(53, 13)
        Me.Label10.TabIndex = 29
        Me.Label10.Text = "Version "
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.BackColor = System.Drawing.Color.Transparent
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(301, 330)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(79, 13)
        Me.Label11.TabIndex = 30
        Me.Label11.Text = "Copyright OBLEMEX "
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(374, 317)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(130, 13)
        Me.Label1.TabIndex = 31
        Me.Label1.Text = "Herramienta Gratuita |"
        '
        'cbFormato
        '
        Me.cbFormato.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbFormato.FormattingEnabled = True
        Me.cbFormato.Items.AddRange(New Object() {"606 - Compra de Bienes y Servicios", "607 - Venta de Bienes y Servicios", "608 - NCF Anulados", "612 - Compras de Divisas", "613 - Ventas de Divisas", "646 - Detalle del Impuesto Emision de Cheques y Transf. Electronicas", "656 - Reporte de bienes sujetos a depreciación acelerada"})
        Me.cbFormato.Location = New System.Drawing.Point(138, 58)
        Me.cbFormato.Name = "cbFormato"
        Me.cbFormato.Size = New System.Drawing.Size(183, 20)
        Me.cbFormato.TabIndex = 32
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.BackColor = System.Drawing.Color.Transparent
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(25, 61)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(45, 13)
        Me.Label12.TabIndex = 33
        Me.Label12.Text = "Formato"
        '
        'txtPeriodoHasta
        '
        Me.txtPeriodoHasta.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPeriodoHasta.Location = New System.Drawing.Point(241, 101)
        Me.txtPeriodoHasta.MaxLength = 11
        Me.txtPeriodoHasta.Name = "txtPeriodoHasta"
        Me.txtPeriodoHasta.Size = New System.Drawing.Size(80, 18)
        Me.txtPeriodoHasta.TabIndex = 35
        Me.txtPeriodoHasta.Visible = False
        '
        'lblG
        '
        Me.lblG.AutoSize = True
        Me.lblG.BackColor = System.Drawing.Color.Transparent
        Me.lblG.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblG.Location = New System.Drawing.Point(225, 103)
        Me.lblG.Name = "lblG"
        Me.lblG.Size = New System.Drawing.Size(10, 13)
        Me.lblG.TabIndex = 36
        Me.lblG.Text = "/"
        Me.lblG.Visible = False
        '
        'lblRet
        '
        Me.lblRet.AutoSize = True
        Me.lblRet.BackColor = System.Drawing.Color.Transparent
        Me.lblRet.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRet.Location = New System.Drawing.Point(196, 125)
        Me.lblRet.Name = "lblRet"
        Me.lblRet.Size = New System.Drawing.Size(49, 13)
        Me.lblRet.TabIndex = 37
        Me.lblRet.Text = "Retenido"
        '
        'txtITBISRet
        '
        Me.txtITBISRet.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtITBISRet.Location = New System.Drawing.Point(251, 122)
        Me.txtITBISRet.MaxLength = 12
        Me.txtITBISRet.Name = "txtITBISRet"
        Me.txtITBISRet.Size = New System.Drawing.Size(70, 18)
        Me.txtITBISRet.TabIndex = 38
        '
        'lblTiempoDeEjecucion
        '
        Me.lblTiempoDeEjecucion.AutoSize = True
        Me.lblTiempoDeEjecucion.Location = New System.Drawing.Point(167, 0)
        Me.lblTiempoDeEjecucion.Name = "lblTiempoDeEjecucion"
        Me.lblTiempoDeEjecucion.Size = New System.Drawing.Size(16, 13)
        Me.lblTiempoDeEjecucion.TabIndex = 39
        Me.lblTiempoDeEjecucion.Text = "..."
        Me.lblTiempoDeEjecucion.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Controls.Add(Me.lblTiempoDeEjecucion)
        Me.FlowLayoutPanel1.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(363, 190)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(186, 16)
        Me.FlowLayoutPanel1.TabIndex = 40
        '
        'tTiempoEjecucion
        '
        Me.tTiempoEjecucion.Interval = 1000
        '
        'frm_Verified
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = Global.OBLEMEX.PreValidado.My.Resources.Resources.back
        Me.ClientSize = New System.Drawing.Size(584, 357)
        Me.Controls.Add(Me.FlowLayoutPanel1)
        Me.Controls.Add(Me.txtITBISRet)
        Me.Controls.Add(Me.lblRet)
        Me.Controls.Add(Me.lblG)
        Me.Controls.Add(Me.txtPeriodoHasta)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.cbFormato)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.txtError)
        Me.Controls.Add(Me.btnVerErr)
        Me.Controls.Add(Me.lblDetalleBarra)
        Me.Controls.Add(Me.btnGuardar)
        Me.Controls.Add(Me.pgBar)
        Me.Controls.Add(Me.lblErrores)
        Me.Controls.Add(Me.lblRegAct)
        Me.Controls.Add(Me.lblTotalR)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnVerified)
        Me.Controls.Add(Me.txtOpenDialog)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtpath)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtMontoFac)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtITBIFac)
        Me.Controls.Add(Me.lblPeriodo)
        Me.Controls.Add(Me.txtPeriodo)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtRnc)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frm_Verified"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "OBLEMEX"
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.FlowLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Private Sub Clear_Text()
        Me.txtRnc.Text = ""
        Me.txtPeriodo.Text = ""
        Me.txtPeriodoHasta.Text = ""
        Me.txtITBIFac.Text = ""
        Me.txtMontoFac.Text = ""
        Me.txtpath.Text = ""

    End Sub

    ''' <summary>
    ''' These positions put the file row where the ITBIS row sits. Cambiar_608_Normal restores the
    ''' designer positions, so both must change together with the designer.
    ''' </summary>
    Private Sub Cambiar_608_Down()
        Me.txtOpenDialog.Location = New Point(297, 121)
        Me.txtpath.Location = New Point(138, 122)
        Me.Label5.Location = New Point(25, 125)


    End Sub
    Private Sub Cambiar_608_Normal()
        Me.txtOpenDialog.Location = New Point(297, 165)
        Me.txtpath.Location = New Point(138, 166)
        Me.Label5.Location = New Point(25, 169)

    End Sub
    ''' <summary>
    ''' The amount row moves into the hidden ITBIS row and the file row moves up one row.
    ''' Cambiar_612613_Normal undoes this.
    ''' </summary>
    Private Sub Cambiar_612613_Down()
        Me.txtITBIFac.Visible = False
        Me.Label4.Visible = False
        Me.txtOpenDialog.Location = New Point(297, 143)
        Me.txtMontoFac.Location = New Point(138, 122)
        Me.txtpath.Location = New Point(138, 144)
        Me.Label5.Location = New Point(25, 147)
        Me.Label6.Location = New Point(25, 125)
    End Sub

    Private Sub Cambiar_612613_Normal()
        Me.txtITBIFac.Visible = True
        Me.Label4.Visible = True
        Me.txtOpenDialog.Location = New Point(297, 165)
        Me.txtMontoFac.Location = New Point(138, 144)
        Me.txtpath.Location = New Point(138, 166)
        Me.Label5.Location = New Point(25, 169)
        Me.Label6.Location = New Point(25, 147)
    End Sub
    ''' <summary>
    ''' Codes must be exactly two digits, "01" through "11", so "1" or " 1" is rejected.
    ''' </summary>
    Private Function TipoBienesServicios_606(ByVal strTBien As String) As Boolean

        If strTBien = "01" Or strTBien = "02" Or strTBien = "03" Or strTBien = "04" Or strTBien = "05" Or strTBien = "06" Or strTBien = "07" Or strTBien = "08" Or strTBien = "09" Or strTBien = "10" Or strTBien = "11" Then
            Return True
        End If

        Return False
    End Function
    ''' <summary>
    ''' Only types "1" and "2" return True. Every other type returns False whatever prnc holds.
    ''' </summary>
    Private Function TipoIdentificacionValido(ByVal strTBien As Char, Optional ByVal prnc As String = "-1-") As Boolean

        If Not (strTBien = "1" Or strTBien = "2") Then

            If Not prnc = "-1-" Then
                If prnc.Trim.Length > 9 And strTBien = "1" Then
                    Return True
                End If
                If prnc.Trim.Length <= 11 And strTBien = "2" Then
                    Return True
                End If
                If prnc.Trim.Length < 9 And strTBien = "1" Then
                    Return True
                End If


            End If
            Return False
        Else
            Return True
        End If


    End Function
    ''' <summary>
    ''' Type "1" needs exactly 9 digits and type "2" exactly 11. Any other type returns True without
    ''' checking prnc.
    ''' </summary>
    Private Function TipoIdentificacionValido_2(ByVal strTBien As Char, ByVal prnc As String, ByRef strErr As String) As Boolean
        Dim prnc_t As String = prnc.Trim

        ' The label depends only on the trimmed length, not the type. For example, 11 characters
        ' gives "La Cédula" even when the type is "1".
        If prnc_t.Length = 11 Then
            strErr = "La Cédula"
        Else
            strErr = "El Rnc"
        End If

        If strTBien = "1" Or strTBien = "2" Then

            Select Case (strTBien)
                Case "1"c
                    If prnc_t.Length <> 9 Then
                        Return False

                    End If

                    If NumeroValido(prnc_t, prnc_t.Length) <> True Then
                        Return False
                    End If


                Case "2"c
                    If prnc_t.Length <> 11 Then
                        Return False

                    End If

                    If NumeroValido(prnc_t, prnc_t.Length) <> True Then
                        Return False
                    End If
            End Select

            Return True
        End If
        Return True
    End Function



    Private Sub frm_Verified_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Me.Label11.Text = String.Format("Copyright OBLEMEX © {0}. Todos los Derechos Reservados", DateTime.Now.Year)

    End Sub


    Private Sub txtPeriodo_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPeriodo.TextChanged

        ' The 607 layout depends on the period. Val reads a partial entry such as "2018" as 2018,
        ' which is below 201805, so the totals stay visible until all six digits are typed.
        If Val(Mid(Trim(cbFormato.Text), 1, 3)) = 607 Then
            If Val(txtPeriodo.Text) >= PeriodoNuevoTipo Then
                Me.Label4.Visible = False
                Me.Label6.Visible = False
                Me.txtITBIFac.Visible = False
                Me.txtMontoFac.Visible = False
                Me.txtITBIFac.Text = String.Empty
                Me.txtMontoFac.Text = String.Empty
                ' From 201805 on, both totals are hidden and emptied, and the file row moves up
                ' into the ITBIS row.
                Cambiar_608_Down()
            Else
                Me.Label4.Visible = True
                Me.Label6.Visible = True
                Me.txtITBIFac.Visible = True
                Me.txtMontoFac.Visible = True
                Me.txtITBIFac.Text = String.Empty
                Me.txtMontoFac.Text = String.Empty
                Cambiar_608_Normal()
            End If
        End If

    End Sub


    Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label1.Click

    End Sub

    Private Sub Label2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label2.Click

    End Sub

    Private Sub txtRnc_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtRnc.TextChanged

    End Sub

    Private Sub Label10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label10.Click

    End Sub
End Class
