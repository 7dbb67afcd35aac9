<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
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

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.PreViewPanel = New System.Windows.Forms.Panel()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.PreviewMapSc_ToolStripComboBox = New System.Windows.Forms.ToolStripComboBox()
        Me.Export_ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.Panel0 = New System.Windows.Forms.Panel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Preview_VScrollBar = New System.Windows.Forms.VScrollBar()
        Me.Preview_HScrollBar = New System.Windows.Forms.HScrollBar()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Report_TextBox = New System.Windows.Forms.TextBox()
        Me.Year_TextBox = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Perf_TextBox = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Org_TextBox = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.AnnexName_TextBox = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.AnnexNmb1_TextBox = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.AnnexNmb_TextBox = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Scale_TextBox = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.ScaleQual_TextBox = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.Comp_TextBox = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Autor_TextBox = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.ToolStrip1.SuspendLayout()
        Me.Panel0.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.SuspendLayout()
        '
        'PreViewPanel
        '
        Me.PreViewPanel.BackColor = System.Drawing.Color.White
        Me.PreViewPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PreViewPanel.Location = New System.Drawing.Point(0, 25)
        Me.PreViewPanel.Name = "PreViewPanel"
        Me.PreViewPanel.Size = New System.Drawing.Size(894, 390)
        Me.PreViewPanel.TabIndex = 4
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PreviewMapSc_ToolStripComboBox, Me.Export_ToolStripButton})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(894, 25)
        Me.ToolStrip1.TabIndex = 3
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'PreviewMapSc_ToolStripComboBox
        '
        Me.PreviewMapSc_ToolStripComboBox.Items.AddRange(New Object() {"100%", "150%", "50%", "25%"})
        Me.PreviewMapSc_ToolStripComboBox.Name = "PreviewMapSc_ToolStripComboBox"
        Me.PreviewMapSc_ToolStripComboBox.Size = New System.Drawing.Size(75, 25)
        '
        'Export_ToolStripButton
        '
        Me.Export_ToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Export_ToolStripButton.Image = CType(resources.GetObject("Export_ToolStripButton.Image"), System.Drawing.Image)
        Me.Export_ToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Export_ToolStripButton.Name = "Export_ToolStripButton"
        Me.Export_ToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.Export_ToolStripButton.ToolTipText = "Сохранить штамп в формате Shape"
        '
        'Panel0
        '
        Me.Panel0.Controls.Add(Me.Panel1)
        Me.Panel0.Controls.Add(Me.TabControl1)
        Me.Panel0.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel0.Location = New System.Drawing.Point(0, 0)
        Me.Panel0.Name = "Panel0"
        Me.Panel0.Size = New System.Drawing.Size(894, 784)
        Me.Panel0.TabIndex = 2
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Preview_VScrollBar)
        Me.Panel1.Controls.Add(Me.Preview_HScrollBar)
        Me.Panel1.Controls.Add(Me.PreViewPanel)
        Me.Panel1.Controls.Add(Me.ToolStrip1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 369)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(894, 415)
        Me.Panel1.TabIndex = 1
        '
        'Preview_VScrollBar
        '
        Me.Preview_VScrollBar.Dock = System.Windows.Forms.DockStyle.Right
        Me.Preview_VScrollBar.Location = New System.Drawing.Point(877, 25)
        Me.Preview_VScrollBar.Name = "Preview_VScrollBar"
        Me.Preview_VScrollBar.Size = New System.Drawing.Size(17, 373)
        Me.Preview_VScrollBar.TabIndex = 6
        '
        'Preview_HScrollBar
        '
        Me.Preview_HScrollBar.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Preview_HScrollBar.Location = New System.Drawing.Point(0, 398)
        Me.Preview_HScrollBar.Name = "Preview_HScrollBar"
        Me.Preview_HScrollBar.Size = New System.Drawing.Size(894, 17)
        Me.Preview_HScrollBar.TabIndex = 5
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(894, 369)
        Me.TabControl1.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.GroupBox1)
        Me.TabPage1.Controls.Add(Me.Org_TextBox)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(886, 343)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Организация, отчет"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Report_TextBox)
        Me.GroupBox1.Controls.Add(Me.Year_TextBox)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Perf_TextBox)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Location = New System.Drawing.Point(329, 18)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(482, 312)
        Me.GroupBox1.TabIndex = 19
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Характеристики отчета"
        '
        'Report_TextBox
        '
        Me.Report_TextBox.Location = New System.Drawing.Point(13, 44)
        Me.Report_TextBox.Multiline = True
        Me.Report_TextBox.Name = "Report_TextBox"
        Me.Report_TextBox.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.Report_TextBox.Size = New System.Drawing.Size(456, 131)
        Me.Report_TextBox.TabIndex = 14
        Me.Report_TextBox.WordWrap = False
        '
        'Year_TextBox
        '
        Me.Year_TextBox.Location = New System.Drawing.Point(395, 212)
        Me.Year_TextBox.Name = "Year_TextBox"
        Me.Year_TextBox.Size = New System.Drawing.Size(56, 20)
        Me.Year_TextBox.TabIndex = 16
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.Label3.Location = New System.Drawing.Point(366, 196)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(109, 13)
        Me.Label3.TabIndex = 15
        Me.Label3.Text = "Год сдачи отчета"
        '
        'Perf_TextBox
        '
        Me.Perf_TextBox.Location = New System.Drawing.Point(22, 213)
        Me.Perf_TextBox.Multiline = True
        Me.Perf_TextBox.Name = "Perf_TextBox"
        Me.Perf_TextBox.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.Perf_TextBox.Size = New System.Drawing.Size(322, 82)
        Me.Perf_TextBox.TabIndex = 18
        Me.Perf_TextBox.WordWrap = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.Label4.Location = New System.Drawing.Point(32, 196)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(312, 13)
        Me.Label4.TabIndex = 17
        Me.Label4.Text = "Ответственные исполнители (ФИО через запятую)"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.Label2.Location = New System.Drawing.Point(23, 27)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(138, 13)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "Наименование отчета"
        '
        'Org_TextBox
        '
        Me.Org_TextBox.Location = New System.Drawing.Point(12, 66)
        Me.Org_TextBox.Multiline = True
        Me.Org_TextBox.Name = "Org_TextBox"
        Me.Org_TextBox.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.Org_TextBox.Size = New System.Drawing.Size(301, 127)
        Me.Org_TextBox.TabIndex = 12
        Me.Org_TextBox.WordWrap = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.Label1.Location = New System.Drawing.Point(22, 49)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(175, 13)
        Me.Label1.TabIndex = 11
        Me.Label1.Text = "Наименование организации"
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.AnnexName_TextBox)
        Me.TabPage3.Controls.Add(Me.Label7)
        Me.TabPage3.Controls.Add(Me.AnnexNmb1_TextBox)
        Me.TabPage3.Controls.Add(Me.Label6)
        Me.TabPage3.Controls.Add(Me.AnnexNmb_TextBox)
        Me.TabPage3.Controls.Add(Me.Label5)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(886, 343)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Приложение"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'AnnexName_TextBox
        '
        Me.AnnexName_TextBox.Location = New System.Drawing.Point(286, 53)
        Me.AnnexName_TextBox.Multiline = True
        Me.AnnexName_TextBox.Name = "AnnexName_TextBox"
        Me.AnnexName_TextBox.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.AnnexName_TextBox.Size = New System.Drawing.Size(563, 252)
        Me.AnnexName_TextBox.TabIndex = 30
        Me.AnnexName_TextBox.WordWrap = False
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label7.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.Label7.Location = New System.Drawing.Point(296, 36)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(171, 13)
        Me.Label7.TabIndex = 29
        Me.Label7.Text = "Наименование приложения"
        '
        'AnnexNmb1_TextBox
        '
        Me.AnnexNmb1_TextBox.Location = New System.Drawing.Point(144, 67)
        Me.AnnexNmb1_TextBox.Name = "AnnexNmb1_TextBox"
        Me.AnnexNmb1_TextBox.Size = New System.Drawing.Size(70, 20)
        Me.AnnexNmb1_TextBox.TabIndex = 28
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label6.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.Label6.Location = New System.Drawing.Point(12, 70)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(88, 13)
        Me.Label6.TabIndex = 27
        Me.Label6.Text = "Номер листа:"
        '
        'AnnexNmb_TextBox
        '
        Me.AnnexNmb_TextBox.Location = New System.Drawing.Point(144, 34)
        Me.AnnexNmb_TextBox.Name = "AnnexNmb_TextBox"
        Me.AnnexNmb_TextBox.Size = New System.Drawing.Size(70, 20)
        Me.AnnexNmb_TextBox.TabIndex = 26
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label5.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.Label5.Location = New System.Drawing.Point(12, 37)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(126, 13)
        Me.Label5.TabIndex = 25
        Me.Label5.Text = "Номер приложения:"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.Scale_TextBox)
        Me.TabPage2.Controls.Add(Me.Label9)
        Me.TabPage2.Controls.Add(Me.ScaleQual_TextBox)
        Me.TabPage2.Controls.Add(Me.Label8)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(886, 343)
        Me.TabPage2.TabIndex = 3
        Me.TabPage2.Text = "Масштаб, топооснова"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'Scale_TextBox
        '
        Me.Scale_TextBox.Location = New System.Drawing.Point(231, 46)
        Me.Scale_TextBox.Name = "Scale_TextBox"
        Me.Scale_TextBox.Size = New System.Drawing.Size(206, 20)
        Me.Scale_TextBox.TabIndex = 16
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label9.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.Label9.Location = New System.Drawing.Point(290, 30)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(60, 13)
        Me.Label9.TabIndex = 15
        Me.Label9.Text = "Масштаб"
        '
        'ScaleQual_TextBox
        '
        Me.ScaleQual_TextBox.Location = New System.Drawing.Point(25, 116)
        Me.ScaleQual_TextBox.Multiline = True
        Me.ScaleQual_TextBox.Name = "ScaleQual_TextBox"
        Me.ScaleQual_TextBox.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.ScaleQual_TextBox.Size = New System.Drawing.Size(844, 179)
        Me.ScaleQual_TextBox.TabIndex = 14
        Me.ScaleQual_TextBox.WordWrap = False
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label8.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.Label8.Location = New System.Drawing.Point(242, 92)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(180, 13)
        Me.Label8.TabIndex = 13
        Me.Label8.Text = "Использованная топооснова"
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.Comp_TextBox)
        Me.TabPage4.Controls.Add(Me.Label11)
        Me.TabPage4.Controls.Add(Me.Autor_TextBox)
        Me.TabPage4.Controls.Add(Me.Label10)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(886, 343)
        Me.TabPage4.TabIndex = 4
        Me.TabPage4.Text = "Составители"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'Comp_TextBox
        '
        Me.Comp_TextBox.Location = New System.Drawing.Point(463, 39)
        Me.Comp_TextBox.Multiline = True
        Me.Comp_TextBox.Name = "Comp_TextBox"
        Me.Comp_TextBox.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.Comp_TextBox.Size = New System.Drawing.Size(401, 182)
        Me.Comp_TextBox.TabIndex = 16
        Me.Comp_TextBox.WordWrap = False
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label11.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.Label11.Location = New System.Drawing.Point(479, 23)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(375, 13)
        Me.Label11.TabIndex = 15
        Me.Label11.Text = "Авторы компьютерного представления (ФИО через запятую)"
        '
        'Autor_TextBox
        '
        Me.Autor_TextBox.Location = New System.Drawing.Point(17, 39)
        Me.Autor_TextBox.Multiline = True
        Me.Autor_TextBox.Name = "Autor_TextBox"
        Me.Autor_TextBox.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.Autor_TextBox.Size = New System.Drawing.Size(401, 182)
        Me.Autor_TextBox.TabIndex = 14
        Me.Autor_TextBox.WordWrap = False
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label10.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.Label10.Location = New System.Drawing.Point(30, 23)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(216, 13)
        Me.Label10.TabIndex = 13
        Me.Label10.Text = "Составители (ФИО через запятую)"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(894, 784)
        Me.Controls.Add(Me.Panel0)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form1"
        Me.Text = "Формирование штампов для графических приложений отчетов"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.Panel0.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage4.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents PreViewPanel As System.Windows.Forms.Panel
    Friend WithEvents PreviewMapSc_ToolStripComboBox As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents Panel0 As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Preview_VScrollBar As System.Windows.Forms.VScrollBar
    Friend WithEvents Preview_HScrollBar As System.Windows.Forms.HScrollBar
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents Org_TextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Report_TextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Perf_TextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Year_TextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents AnnexName_TextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents AnnexNmb1_TextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents AnnexNmb_TextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents ScaleQual_TextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Scale_TextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents Autor_TextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Comp_TextBox As System.Windows.Forms.TextBox
    Friend WithEvents Export_ToolStripButton As System.Windows.Forms.ToolStripButton

End Class
