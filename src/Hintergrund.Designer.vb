<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Hintergrund
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Hintergrund))
        Me.VerschiebungK2 = New System.Windows.Forms.NumericUpDown()
        Me.VerschiebungK1 = New System.Windows.Forms.NumericUpDown()
        Me.SerialPort1 = New System.IO.Ports.SerialPort(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.Pb_Cancel = New System.Windows.Forms.PictureBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmb_com = New System.Windows.Forms.ComboBox()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.RangeK1 = New System.Windows.Forms.NumericUpDown()
        Me.RangeK2 = New System.Windows.Forms.NumericUpDown()
        Me.txt_com = New System.Windows.Forms.TextBox()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        CType(Me.VerschiebungK2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.VerschiebungK1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Pb_Cancel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RangeK1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RangeK2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'VerschiebungK2
        '
        Me.VerschiebungK2.BackColor = System.Drawing.Color.Black
        Me.VerschiebungK2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.VerschiebungK2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.VerschiebungK2.ForeColor = System.Drawing.Color.Silver
        Me.VerschiebungK2.Location = New System.Drawing.Point(638, 537)
        Me.VerschiebungK2.Maximum = New Decimal(New Integer() {60000, 0, 0, 0})
        Me.VerschiebungK2.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.VerschiebungK2.Name = "VerschiebungK2"
        Me.VerschiebungK2.ReadOnly = True
        Me.VerschiebungK2.Size = New System.Drawing.Size(18, 30)
        Me.VerschiebungK2.TabIndex = 3
        Me.VerschiebungK2.Value = New Decimal(New Integer() {30000, 0, 0, 0})
        '
        'VerschiebungK1
        '
        Me.VerschiebungK1.BackColor = System.Drawing.Color.Black
        Me.VerschiebungK1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.VerschiebungK1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.VerschiebungK1.ForeColor = System.Drawing.Color.Silver
        Me.VerschiebungK1.Location = New System.Drawing.Point(577, 537)
        Me.VerschiebungK1.Maximum = New Decimal(New Integer() {60000, 0, 0, 0})
        Me.VerschiebungK1.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.VerschiebungK1.Name = "VerschiebungK1"
        Me.VerschiebungK1.ReadOnly = True
        Me.VerschiebungK1.Size = New System.Drawing.Size(18, 30)
        Me.VerschiebungK1.TabIndex = 2
        Me.VerschiebungK1.Value = New Decimal(New Integer() {30000, 0, 0, 0})
        '
        'SerialPort1
        '
        '
        'ToolTip1
        '
        Me.ToolTip1.AutomaticDelay = 0
        Me.ToolTip1.BackColor = System.Drawing.SystemColors.MenuHighlight
        Me.ToolTip1.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.ToolTip1.UseAnimation = False
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.SystemColors.ControlText
        Me.PictureBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.PictureBox1.Location = New System.Drawing.Point(741, 7)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(22, 14)
        Me.PictureBox1.TabIndex = 52
        Me.PictureBox1.TabStop = False
        '
        'PictureBox2
        '
        Me.PictureBox2.BackColor = System.Drawing.SystemColors.ControlText
        Me.PictureBox2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.PictureBox2.Location = New System.Drawing.Point(715, 5)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(16, 19)
        Me.PictureBox2.TabIndex = 53
        Me.PictureBox2.TabStop = False
        '
        'Pb_Cancel
        '
        Me.Pb_Cancel.BackColor = System.Drawing.SystemColors.ControlText
        Me.Pb_Cancel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Pb_Cancel.Location = New System.Drawing.Point(773, 2)
        Me.Pb_Cancel.Name = "Pb_Cancel"
        Me.Pb_Cancel.Size = New System.Drawing.Size(23, 23)
        Me.Pb_Cancel.TabIndex = 54
        Me.Pb_Cancel.TabStop = False
        '
        'Timer1
        '
        Me.Timer1.Enabled = False
        Me.Timer1.Interval = 1000
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Black
        Me.Label2.ForeColor = System.Drawing.Color.DodgerBlue
        Me.Label2.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label2.Location = New System.Drawing.Point(680, 408)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(12, 17)
        Me.Label2.TabIndex = 20
        Me.Label2.Text = " "
        Me.Label2.Visible = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.Black
        Me.Label3.ForeColor = System.Drawing.Color.Red
        Me.Label3.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label3.Location = New System.Drawing.Point(680, 458)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(12, 17)
        Me.Label3.TabIndex = 22
        Me.Label3.Text = " "
        Me.Label3.Visible = False
        '
        'cmb_com
        '
        Me.cmb_com.BackColor = System.Drawing.Color.Black
        Me.cmb_com.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmb_com.ForeColor = System.Drawing.SystemColors.Menu
        Me.cmb_com.FormattingEnabled = True
        Me.cmb_com.Location = New System.Drawing.Point(683, 514)
        Me.cmb_com.Name = "cmb_com"
        Me.cmb_com.Size = New System.Drawing.Size(87, 24)
        Me.cmb_com.Sorted = True
        Me.cmb_com.TabIndex = 51
        '
        'TextBox2
        '
        Me.TextBox2.BackColor = System.Drawing.Color.Black
        Me.TextBox2.Enabled = False
        Me.TextBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.TextBox2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextBox2.Location = New System.Drawing.Point(683, 474)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(70, 30)
        Me.TextBox2.TabIndex = 24
        Me.TextBox2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.TextBox2.Visible = False
        '
        'RangeK1
        '
        Me.RangeK1.BackColor = System.Drawing.Color.Black
        Me.RangeK1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.RangeK1.ForeColor = System.Drawing.Color.Silver
        Me.RangeK1.Location = New System.Drawing.Point(752, 424)
        Me.RangeK1.Maximum = New Decimal(New Integer() {6, 0, 0, 0})
        Me.RangeK1.Name = "RangeK1"
        Me.RangeK1.ReadOnly = True
        Me.RangeK1.Size = New System.Drawing.Size(18, 30)
        Me.RangeK1.TabIndex = 0
        Me.RangeK1.Value = New Decimal(New Integer() {3, 0, 0, 0})
        Me.RangeK1.Visible = False
        '
        'RangeK2
        '
        Me.RangeK2.BackColor = System.Drawing.Color.Black
        Me.RangeK2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.RangeK2.ForeColor = System.Drawing.Color.Silver
        Me.RangeK2.Location = New System.Drawing.Point(752, 474)
        Me.RangeK2.Maximum = New Decimal(New Integer() {6, 0, 0, 0})
        Me.RangeK2.Name = "RangeK2"
        Me.RangeK2.ReadOnly = True
        Me.RangeK2.Size = New System.Drawing.Size(18, 30)
        Me.RangeK2.TabIndex = 1
        Me.RangeK2.Value = New Decimal(New Integer() {3, 0, 0, 0})
        Me.RangeK2.Visible = False
        '
        'txt_com
        '
        Me.txt_com.BackColor = System.Drawing.Color.Black
        Me.txt_com.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txt_com.Enabled = False
        Me.txt_com.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_com.ForeColor = System.Drawing.SystemColors.Menu
        Me.txt_com.Location = New System.Drawing.Point(682, 514)
        Me.txt_com.Name = "txt_com"
        Me.txt_com.Size = New System.Drawing.Size(72, 24)
        Me.txt_com.TabIndex = 55
        '
        'TextBox1
        '
        Me.TextBox1.BackColor = System.Drawing.Color.Black
        Me.TextBox1.Enabled = False
        Me.TextBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.TextBox1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextBox1.Location = New System.Drawing.Point(683, 424)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(70, 30)
        Me.TextBox1.TabIndex = 56
        Me.TextBox1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.TextBox1.Visible = False
        '
        'Hintergrund
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(800, 566)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.txt_com)
        Me.Controls.Add(Me.Pb_Cancel)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.RangeK2)
        Me.Controls.Add(Me.RangeK1)
        Me.Controls.Add(Me.TextBox2)
        Me.Controls.Add(Me.cmb_com)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.VerschiebungK1)
        Me.Controls.Add(Me.VerschiebungK2)
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Hintergrund"
        Me.Text = "Form1"
        CType(Me.VerschiebungK2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.VerschiebungK1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Pb_Cancel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RangeK1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RangeK2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents VerschiebungK2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents VerschiebungK1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents SerialPort1 As System.IO.Ports.SerialPort
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents Pb_Cancel As System.Windows.Forms.PictureBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmb_com As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents RangeK1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents RangeK2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents txt_com As System.Windows.Forms.TextBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox

End Class
