<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_Main
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form_Main))
        Me.Label_Mode = New System.Windows.Forms.Label()
        Me.RadioButton_Split = New System.Windows.Forms.RadioButton()
        Me.RadioButton_Merge = New System.Windows.Forms.RadioButton()
        Me.Label_FragmentSize = New System.Windows.Forms.Label()
        Me.NumericUpDown_FragmentSize = New System.Windows.Forms.NumericUpDown()
        Me.ComboBox_FragmentSizeUnit = New System.Windows.Forms.ComboBox()
        Me.LinkLabel_TL = New System.Windows.Forms.LinkLabel()
        Me.Button_Start = New System.Windows.Forms.Button()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripProgressBar1 = New System.Windows.Forms.ToolStripProgressBar()
        Me.OpenFileDialog_Split = New System.Windows.Forms.OpenFileDialog()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.OpenFileDialog_Merge = New System.Windows.Forms.OpenFileDialog()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.Button_Stop = New System.Windows.Forms.Button()
        CType(Me.NumericUpDown_FragmentSize, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label_Mode
        '
        Me.Label_Mode.AutoSize = True
        Me.Label_Mode.Location = New System.Drawing.Point(12, 14)
        Me.Label_Mode.Name = "Label_Mode"
        Me.Label_Mode.Size = New System.Drawing.Size(37, 13)
        Me.Label_Mode.TabIndex = 0
        Me.Label_Mode.Text = "Mode:"
        '
        'RadioButton_Split
        '
        Me.RadioButton_Split.AutoSize = True
        Me.RadioButton_Split.Checked = True
        Me.RadioButton_Split.Location = New System.Drawing.Point(95, 12)
        Me.RadioButton_Split.Name = "RadioButton_Split"
        Me.RadioButton_Split.Size = New System.Drawing.Size(45, 17)
        Me.RadioButton_Split.TabIndex = 1
        Me.RadioButton_Split.TabStop = True
        Me.RadioButton_Split.Text = "Split"
        Me.RadioButton_Split.UseVisualStyleBackColor = True
        '
        'RadioButton_Merge
        '
        Me.RadioButton_Merge.AutoSize = True
        Me.RadioButton_Merge.Location = New System.Drawing.Point(146, 12)
        Me.RadioButton_Merge.Name = "RadioButton_Merge"
        Me.RadioButton_Merge.Size = New System.Drawing.Size(55, 17)
        Me.RadioButton_Merge.TabIndex = 2
        Me.RadioButton_Merge.TabStop = True
        Me.RadioButton_Merge.Text = "Merge"
        Me.RadioButton_Merge.UseVisualStyleBackColor = True
        '
        'Label_FragmentSize
        '
        Me.Label_FragmentSize.AutoSize = True
        Me.Label_FragmentSize.Location = New System.Drawing.Point(12, 37)
        Me.Label_FragmentSize.Name = "Label_FragmentSize"
        Me.Label_FragmentSize.Size = New System.Drawing.Size(77, 13)
        Me.Label_FragmentSize.TabIndex = 3
        Me.Label_FragmentSize.Text = "Fragment Size:"
        '
        'NumericUpDown_FragmentSize
        '
        Me.NumericUpDown_FragmentSize.Location = New System.Drawing.Point(95, 35)
        Me.NumericUpDown_FragmentSize.Maximum = New Decimal(New Integer() {-1, 2147483647, 0, 0})
        Me.NumericUpDown_FragmentSize.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDown_FragmentSize.Name = "NumericUpDown_FragmentSize"
        Me.NumericUpDown_FragmentSize.Size = New System.Drawing.Size(134, 20)
        Me.NumericUpDown_FragmentSize.TabIndex = 4
        Me.NumericUpDown_FragmentSize.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.NumericUpDown_FragmentSize.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'ComboBox_FragmentSizeUnit
        '
        Me.ComboBox_FragmentSizeUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_FragmentSizeUnit.FormattingEnabled = True
        Me.ComboBox_FragmentSizeUnit.Items.AddRange(New Object() {"B", "KB", "MB", "GB", "TB", "PB", "EB"})
        Me.ComboBox_FragmentSizeUnit.Location = New System.Drawing.Point(235, 34)
        Me.ComboBox_FragmentSizeUnit.Name = "ComboBox_FragmentSizeUnit"
        Me.ComboBox_FragmentSizeUnit.Size = New System.Drawing.Size(40, 21)
        Me.ComboBox_FragmentSizeUnit.TabIndex = 5
        '
        'LinkLabel_TL
        '
        Me.LinkLabel_TL.AutoSize = True
        Me.LinkLabel_TL.Location = New System.Drawing.Point(12, 66)
        Me.LinkLabel_TL.Name = "LinkLabel_TL"
        Me.LinkLabel_TL.Size = New System.Drawing.Size(120, 13)
        Me.LinkLabel_TL.TabIndex = 8
        Me.LinkLabel_TL.TabStop = True
        Me.LinkLabel_TL.Text = "www.author-site.example"
        '
        'Button_Start
        '
        Me.Button_Start.Location = New System.Drawing.Point(141, 61)
        Me.Button_Start.Name = "Button_Start"
        Me.Button_Start.Size = New System.Drawing.Size(64, 23)
        Me.Button_Start.TabIndex = 6
        Me.Button_Start.Text = "Start"
        Me.Button_Start.UseVisualStyleBackColor = True
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.ToolStripProgressBar1})
        Me.StatusStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 87)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(287, 22)
        Me.StatusStrip1.SizingGrip = False
        Me.StatusStrip1.TabIndex = 9
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(42, 17)
        Me.ToolStripStatusLabel1.Text = "Ready."
        '
        'ToolStripProgressBar1
        '
        Me.ToolStripProgressBar1.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripProgressBar1.Name = "ToolStripProgressBar1"
        Me.ToolStripProgressBar1.Size = New System.Drawing.Size(100, 16)
        '
        'OpenFileDialog_Split
        '
        Me.OpenFileDialog_Split.Filter = "All files|*.*"
        '
        'OpenFileDialog_Merge
        '
        Me.OpenFileDialog_Merge.Filter = "First fragment files|*.001"
        '
        'BackgroundWorker1
        '
        Me.BackgroundWorker1.WorkerReportsProgress = True
        Me.BackgroundWorker1.WorkerSupportsCancellation = True
        '
        'Button_Stop
        '
        Me.Button_Stop.Enabled = False
        Me.Button_Stop.Location = New System.Drawing.Point(211, 61)
        Me.Button_Stop.Name = "Button_Stop"
        Me.Button_Stop.Size = New System.Drawing.Size(64, 23)
        Me.Button_Stop.TabIndex = 7
        Me.Button_Stop.Text = "Stop"
        Me.Button_Stop.UseVisualStyleBackColor = True
        '
        'Form_Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(287, 109)
        Me.Controls.Add(Me.Button_Stop)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.Button_Start)
        Me.Controls.Add(Me.LinkLabel_TL)
        Me.Controls.Add(Me.ComboBox_FragmentSizeUnit)
        Me.Controls.Add(Me.NumericUpDown_FragmentSize)
        Me.Controls.Add(Me.Label_FragmentSize)
        Me.Controls.Add(Me.RadioButton_Merge)
        Me.Controls.Add(Me.RadioButton_Split)
        Me.Controls.Add(Me.Label_Mode)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "Form_Main"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "CALTADEX SAM 4.0.0"
        CType(Me.NumericUpDown_FragmentSize, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label_Mode As System.Windows.Forms.Label
    Friend WithEvents RadioButton_Split As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_Merge As System.Windows.Forms.RadioButton
    Friend WithEvents Label_FragmentSize As System.Windows.Forms.Label
    Friend WithEvents NumericUpDown_FragmentSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents ComboBox_FragmentSizeUnit As System.Windows.Forms.ComboBox
    Friend WithEvents LinkLabel_TL As System.Windows.Forms.LinkLabel
    Friend WithEvents Button_Start As System.Windows.Forms.Button
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripProgressBar1 As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents OpenFileDialog_Split As System.Windows.Forms.OpenFileDialog
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents OpenFileDialog_Merge As System.Windows.Forms.OpenFileDialog
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents Button_Stop As System.Windows.Forms.Button
End Class
