<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.cmbFromIVA = New System.Windows.Forms.ComboBox
        Me.CmbToIva = New System.Windows.Forms.ComboBox
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.PictureBox3 = New System.Windows.Forms.PictureBox
        Me.btnStart = New System.Windows.Forms.Button
        Me.btnAnnulla = New System.Windows.Forms.Button
        Me.cmbConnessione = New System.Windows.Forms.ComboBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.imgUpdate1OK = New System.Windows.Forms.PictureBox
        Me.imgUpdate2OK = New System.Windows.Forms.PictureBox
        Me.imgUpdate2Wrong = New System.Windows.Forms.PictureBox
        Me.imgUpdate1Wrong = New System.Windows.Forms.PictureBox
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgUpdate1OK, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgUpdate2OK, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgUpdate2Wrong, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgUpdate1Wrong, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmbFromIVA
        '
        Me.cmbFromIVA.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFromIVA.FormattingEnabled = True
        Me.cmbFromIVA.Location = New System.Drawing.Point(166, 214)
        Me.cmbFromIVA.Name = "cmbFromIVA"
        Me.cmbFromIVA.Size = New System.Drawing.Size(160, 21)
        Me.cmbFromIVA.TabIndex = 0
        '
        'CmbToIva
        '
        Me.CmbToIva.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbToIva.FormattingEnabled = True
        Me.CmbToIva.Location = New System.Drawing.Point(166, 304)
        Me.CmbToIva.Name = "CmbToIva"
        Me.CmbToIva.Size = New System.Drawing.Size(160, 21)
        Me.CmbToIva.TabIndex = 0
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(12, 146)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(50, 49)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 1
        Me.PictureBox1.TabStop = False
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(445, 60)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Questo programma consente di cambiare l'IVA di gestione degli articoli e di altre " & _
            "impostazioni predefinite sulla connessione al database specificato." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(68, 146)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(386, 49)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Selezionare l'aliquota IVA da sostituire (solo i nuovi documenti fatti da ora in p" & _
            "oi utilizzeranno la nuova impostazione)" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(68, 252)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(386, 49)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Selezionare la nuova aliquota IVA predefinita da usare da ora in poi" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(12, 252)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(50, 49)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox2.TabIndex = 3
        Me.PictureBox2.TabStop = False
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(68, 349)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(386, 49)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Cliccare sul pulsante Avvia per modificare le impostazioni" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'PictureBox3
        '
        Me.PictureBox3.Image = CType(resources.GetObject("PictureBox3.Image"), System.Drawing.Image)
        Me.PictureBox3.Location = New System.Drawing.Point(12, 349)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(50, 49)
        Me.PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox3.TabIndex = 5
        Me.PictureBox3.TabStop = False
        '
        'btnStart
        '
        Me.btnStart.Location = New System.Drawing.Point(71, 427)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(114, 35)
        Me.btnStart.TabIndex = 7
        Me.btnStart.Text = "Avvia"
        Me.btnStart.UseVisualStyleBackColor = True
        '
        'btnAnnulla
        '
        Me.btnAnnulla.Location = New System.Drawing.Point(283, 427)
        Me.btnAnnulla.Name = "btnAnnulla"
        Me.btnAnnulla.Size = New System.Drawing.Size(114, 35)
        Me.btnAnnulla.TabIndex = 7
        Me.btnAnnulla.Text = "Annulla"
        Me.btnAnnulla.UseVisualStyleBackColor = True
        '
        'cmbConnessione
        '
        Me.cmbConnessione.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbConnessione.FormattingEnabled = True
        Me.cmbConnessione.Location = New System.Drawing.Point(71, 83)
        Me.cmbConnessione.Name = "cmbConnessione"
        Me.cmbConnessione.Size = New System.Drawing.Size(255, 21)
        Me.cmbConnessione.TabIndex = 0
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(68, 67)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(68, 13)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "Connessione"
        '
        'imgUpdate1OK
        '
        Me.imgUpdate1OK.Image = CType(resources.GetObject("imgUpdate1OK.Image"), System.Drawing.Image)
        Me.imgUpdate1OK.Location = New System.Drawing.Point(365, 293)
        Me.imgUpdate1OK.Name = "imgUpdate1OK"
        Me.imgUpdate1OK.Size = New System.Drawing.Size(32, 32)
        Me.imgUpdate1OK.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.imgUpdate1OK.TabIndex = 5
        Me.imgUpdate1OK.TabStop = False
        Me.imgUpdate1OK.Visible = False
        '
        'imgUpdate2OK
        '
        Me.imgUpdate2OK.Image = CType(resources.GetObject("imgUpdate2OK.Image"), System.Drawing.Image)
        Me.imgUpdate2OK.Location = New System.Drawing.Point(365, 198)
        Me.imgUpdate2OK.Name = "imgUpdate2OK"
        Me.imgUpdate2OK.Size = New System.Drawing.Size(32, 32)
        Me.imgUpdate2OK.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.imgUpdate2OK.TabIndex = 5
        Me.imgUpdate2OK.TabStop = False
        Me.imgUpdate2OK.Visible = False
        '
        'imgUpdate2Wrong
        '
        Me.imgUpdate2Wrong.Image = CType(resources.GetObject("imgUpdate2Wrong.Image"), System.Drawing.Image)
        Me.imgUpdate2Wrong.Location = New System.Drawing.Point(403, 293)
        Me.imgUpdate2Wrong.Name = "imgUpdate2Wrong"
        Me.imgUpdate2Wrong.Size = New System.Drawing.Size(42, 32)
        Me.imgUpdate2Wrong.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.imgUpdate2Wrong.TabIndex = 5
        Me.imgUpdate2Wrong.TabStop = False
        Me.imgUpdate2Wrong.Visible = False
        '
        'imgUpdate1Wrong
        '
        Me.imgUpdate1Wrong.Image = CType(resources.GetObject("imgUpdate1Wrong.Image"), System.Drawing.Image)
        Me.imgUpdate1Wrong.Location = New System.Drawing.Point(403, 198)
        Me.imgUpdate1Wrong.Name = "imgUpdate1Wrong"
        Me.imgUpdate1Wrong.Size = New System.Drawing.Size(42, 32)
        Me.imgUpdate1Wrong.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.imgUpdate1Wrong.TabIndex = 5
        Me.imgUpdate1Wrong.TabStop = False
        Me.imgUpdate1Wrong.Visible = False
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(469, 485)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.btnAnnulla)
        Me.Controls.Add(Me.btnStart)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.imgUpdate1Wrong)
        Me.Controls.Add(Me.imgUpdate2OK)
        Me.Controls.Add(Me.imgUpdate2Wrong)
        Me.Controls.Add(Me.imgUpdate1OK)
        Me.Controls.Add(Me.PictureBox3)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.CmbToIva)
        Me.Controls.Add(Me.cmbConnessione)
        Me.Controls.Add(Me.cmbFromIVA)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Workland CRM Utility - Cambia IVA - Copyright 2011 RalraTro srl"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgUpdate1OK, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgUpdate2OK, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgUpdate2Wrong, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgUpdate1Wrong, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmbFromIVA As System.Windows.Forms.ComboBox
    Friend WithEvents CmbToIva As System.Windows.Forms.ComboBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents btnStart As System.Windows.Forms.Button
    Friend WithEvents btnAnnulla As System.Windows.Forms.Button
    Friend WithEvents cmbConnessione As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents imgUpdate1OK As System.Windows.Forms.PictureBox
    Friend WithEvents imgUpdate2OK As System.Windows.Forms.PictureBox
    Friend WithEvents imgUpdate2Wrong As System.Windows.Forms.PictureBox
    Friend WithEvents imgUpdate1Wrong As System.Windows.Forms.PictureBox

End Class
