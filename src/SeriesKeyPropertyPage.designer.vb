<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SeriesKeyPropertyPage

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SeriesKeyPropertyPage))
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SSTabSeriesKeyProperties = New System.Windows.Forms.TabControl()
        Me.TabPage0 = New System.Windows.Forms.TabPage()
        Me.cmbMapSeriesFrame = New System.Windows.Forms.ComboBox()
        Me.CmbTemplate = New System.Windows.Forms.ComboBox()
        Me.cmbSection = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.txtAngle = New System.Windows.Forms.TextBox()
        Me.cmbAlignment = New System.Windows.Forms.ComboBox()
        Me.cmdProps = New System.Windows.Forms.Button()
        Me.picSymbol = New System.Windows.Forms.PictureBox()
        Me.cmdExpression = New System.Windows.Forms.Button()
        Me.txtExpression = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.chkAutoRefresh = New System.Windows.Forms.CheckBox()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SSTabSeriesKeyProperties.SuspendLayout()
        Me.TabPage0.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.picSymbol, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Default
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(8, 7)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox1.TabIndex = 11
        Me.PictureBox1.TabStop = False
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(25, 7)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(151, 19)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "Series Key Properties"
        '
        'SSTabSeriesKeyProperties
        '
        Me.SSTabSeriesKeyProperties.Controls.Add(Me.TabPage0)
        Me.SSTabSeriesKeyProperties.Controls.Add(Me.TabPage1)
        Me.SSTabSeriesKeyProperties.Controls.Add(Me.TabPage2)
        Me.SSTabSeriesKeyProperties.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SSTabSeriesKeyProperties.ItemSize = New System.Drawing.Size(42, 18)
        Me.SSTabSeriesKeyProperties.Location = New System.Drawing.Point(8, 35)
        Me.SSTabSeriesKeyProperties.Name = "SSTabSeriesKeyProperties"
        Me.SSTabSeriesKeyProperties.SelectedIndex = 2
        Me.SSTabSeriesKeyProperties.Size = New System.Drawing.Size(429, 412)
        Me.SSTabSeriesKeyProperties.TabIndex = 12
        '
        'TabPage0
        '
        Me.TabPage0.Controls.Add(Me.cmbMapSeriesFrame)
        Me.TabPage0.Controls.Add(Me.CmbTemplate)
        Me.TabPage0.Controls.Add(Me.cmbSection)
        Me.TabPage0.Controls.Add(Me.Label5)
        Me.TabPage0.Controls.Add(Me.Label10)
        Me.TabPage0.Controls.Add(Me.Label7)
        Me.TabPage0.Controls.Add(Me.Label3)
        Me.TabPage0.Location = New System.Drawing.Point(4, 22)
        Me.TabPage0.Name = "TabPage0"
        Me.TabPage0.Size = New System.Drawing.Size(421, 386)
        Me.TabPage0.TabIndex = 0
        Me.TabPage0.Text = "Key"
        Me.TabPage0.UseVisualStyleBackColor = True
        '
        'cmbMapSeriesFrame
        '
        Me.cmbMapSeriesFrame.BackColor = System.Drawing.SystemColors.Window
        Me.cmbMapSeriesFrame.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbMapSeriesFrame.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMapSeriesFrame.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbMapSeriesFrame.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbMapSeriesFrame.Location = New System.Drawing.Point(15, 205)
        Me.cmbMapSeriesFrame.Name = "cmbMapSeriesFrame"
        Me.cmbMapSeriesFrame.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbMapSeriesFrame.Size = New System.Drawing.Size(385, 22)
        Me.cmbMapSeriesFrame.TabIndex = 2
        '
        'CmbTemplate
        '
        Me.CmbTemplate.BackColor = System.Drawing.SystemColors.Window
        Me.CmbTemplate.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmbTemplate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbTemplate.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmbTemplate.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CmbTemplate.Location = New System.Drawing.Point(15, 149)
        Me.CmbTemplate.Name = "CmbTemplate"
        Me.CmbTemplate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmbTemplate.Size = New System.Drawing.Size(385, 22)
        Me.CmbTemplate.TabIndex = 4
        '
        'cmbSection
        '
        Me.cmbSection.BackColor = System.Drawing.SystemColors.Window
        Me.cmbSection.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbSection.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSection.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbSection.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbSection.Location = New System.Drawing.Point(15, 93)
        Me.cmbSection.Name = "cmbSection"
        Me.cmbSection.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbSection.Size = New System.Drawing.Size(385, 22)
        Me.cmbSection.TabIndex = 3
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label5.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(10, 10)
        Me.Label5.Name = "Label5"
        Me.Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label5.Size = New System.Drawing.Size(393, 56)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = resources.GetString("Label5.Text")
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.Color.Transparent
        Me.Label10.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label10.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label10.Location = New System.Drawing.Point(15, 186)
        Me.Label10.Name = "Label10"
        Me.Label10.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label10.Size = New System.Drawing.Size(161, 20)
        Me.Label10.TabIndex = 7
        Me.Label10.Text = "Map Series Frame:"
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label7.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label7.Location = New System.Drawing.Point(15, 129)
        Me.Label7.Name = "Label7"
        Me.Label7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label7.Size = New System.Drawing.Size(161, 21)
        Me.Label7.TabIndex = 6
        Me.Label7.Text = "Template:"
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(15, 74)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(161, 20)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Section:"
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.txtAngle)
        Me.TabPage1.Controls.Add(Me.cmbAlignment)
        Me.TabPage1.Controls.Add(Me.cmdProps)
        Me.TabPage1.Controls.Add(Me.picSymbol)
        Me.TabPage1.Controls.Add(Me.cmdExpression)
        Me.TabPage1.Controls.Add(Me.txtExpression)
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Controls.Add(Me.Label31)
        Me.TabPage1.Controls.Add(Me.Label16)
        Me.TabPage1.Controls.Add(Me.Label4)
        Me.TabPage1.Controls.Add(Me.Label8)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(421, 386)
        Me.TabPage1.TabIndex = 1
        Me.TabPage1.Text = "Key Labels"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'txtAngle
        '
        Me.txtAngle.AcceptsReturn = True
        Me.txtAngle.BackColor = System.Drawing.SystemColors.Window
        Me.txtAngle.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtAngle.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAngle.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtAngle.Location = New System.Drawing.Point(130, 313)
        Me.txtAngle.MaxLength = 0
        Me.txtAngle.Name = "txtAngle"
        Me.txtAngle.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtAngle.Size = New System.Drawing.Size(167, 20)
        Me.txtAngle.TabIndex = 19
        Me.txtAngle.Text = "Text1"
        '
        'cmbAlignment
        '
        Me.cmbAlignment.BackColor = System.Drawing.SystemColors.Window
        Me.cmbAlignment.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbAlignment.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAlignment.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbAlignment.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbAlignment.Location = New System.Drawing.Point(130, 281)
        Me.cmbAlignment.Name = "cmbAlignment"
        Me.cmbAlignment.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbAlignment.Size = New System.Drawing.Size(167, 22)
        Me.cmbAlignment.TabIndex = 16
        '
        'cmdProps
        '
        Me.cmdProps.BackColor = System.Drawing.Color.Transparent
        Me.cmdProps.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdProps.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdProps.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdProps.Location = New System.Drawing.Point(304, 169)
        Me.cmdProps.Name = "cmdProps"
        Me.cmdProps.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdProps.Size = New System.Drawing.Size(101, 23)
        Me.cmdProps.TabIndex = 12
        Me.cmdProps.Text = "Change Symbol..."
        Me.cmdProps.UseVisualStyleBackColor = False
        '
        'picSymbol
        '
        Me.picSymbol.BackColor = System.Drawing.SystemColors.Window
        Me.picSymbol.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picSymbol.Cursor = System.Windows.Forms.Cursors.Default
        Me.picSymbol.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.picSymbol.ForeColor = System.Drawing.SystemColors.ControlText
        Me.picSymbol.Location = New System.Drawing.Point(130, 169)
        Me.picSymbol.Name = "picSymbol"
        Me.picSymbol.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picSymbol.Size = New System.Drawing.Size(167, 105)
        Me.picSymbol.TabIndex = 11
        Me.picSymbol.TabStop = False
        '
        'cmdExpression
        '
        Me.cmdExpression.BackColor = System.Drawing.Color.Transparent
        Me.cmdExpression.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdExpression.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdExpression.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdExpression.Location = New System.Drawing.Point(304, 57)
        Me.cmdExpression.Name = "cmdExpression"
        Me.cmdExpression.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdExpression.Size = New System.Drawing.Size(101, 23)
        Me.cmdExpression.TabIndex = 10
        Me.cmdExpression.Text = "Edit Expression..."
        Me.cmdExpression.UseVisualStyleBackColor = False
        '
        'txtExpression
        '
        Me.txtExpression.AcceptsReturn = True
        Me.txtExpression.BackColor = System.Drawing.SystemColors.Window
        Me.txtExpression.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtExpression.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtExpression.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtExpression.Location = New System.Drawing.Point(130, 57)
        Me.txtExpression.MaxLength = 0
        Me.txtExpression.Multiline = True
        Me.txtExpression.Name = "txtExpression"
        Me.txtExpression.ReadOnly = True
        Me.txtExpression.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtExpression.Size = New System.Drawing.Size(167, 105)
        Me.txtExpression.TabIndex = 9
        Me.txtExpression.Text = "Text1"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(48, 315)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(75, 17)
        Me.Label2.TabIndex = 18
        Me.Label2.Text = "Angle:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label31
        '
        Me.Label31.BackColor = System.Drawing.Color.Transparent
        Me.Label31.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label31.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label31.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label31.Location = New System.Drawing.Point(48, 281)
        Me.Label31.Name = "Label31"
        Me.Label31.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label31.Size = New System.Drawing.Size(75, 17)
        Me.Label31.TabIndex = 17
        Me.Label31.Text = "Alignment:"
        Me.Label31.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label16
        '
        Me.Label16.BackColor = System.Drawing.Color.Transparent
        Me.Label16.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label16.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label16.Location = New System.Drawing.Point(16, 169)
        Me.Label16.Name = "Label16"
        Me.Label16.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label16.Size = New System.Drawing.Size(107, 17)
        Me.Label16.TabIndex = 15
        Me.Label16.Text = "Symbol Preview:"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(8, 57)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(115, 25)
        Me.Label4.TabIndex = 14
        Me.Label4.Text = "Label Expression:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label8.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label8.Location = New System.Drawing.Point(10, 10)
        Me.Label8.Name = "Label8"
        Me.Label8.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label8.Size = New System.Drawing.Size(393, 41)
        Me.Label8.TabIndex = 13
        Me.Label8.Text = "The labels on a key map are generated using an expression which defines the label text and a font symbol."
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.Label35)
        Me.TabPage2.Controls.Add(Me.chkAutoRefresh)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(421, 386)
        Me.TabPage2.TabIndex = 2
        Me.TabPage2.Text = "Options"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'Label35
        '
        Me.Label35.BackColor = System.Drawing.Color.Transparent
        Me.Label35.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label35.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label35.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label35.Location = New System.Drawing.Point(10, 10)
        Me.Label35.Name = "Label35"
        Me.Label35.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label35.Size = New System.Drawing.Size(393, 98)
        Me.Label35.TabIndex = 21
        Me.Label35.Text = resources.GetString("Label35.Text")
        '
        'chkAutoRefresh
        '
        Me.chkAutoRefresh.BackColor = System.Drawing.Color.Transparent
        Me.chkAutoRefresh.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkAutoRefresh.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAutoRefresh.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkAutoRefresh.Location = New System.Drawing.Point(13, 111)
        Me.chkAutoRefresh.Name = "chkAutoRefresh"
        Me.chkAutoRefresh.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkAutoRefresh.Size = New System.Drawing.Size(369, 25)
        Me.chkAutoRefresh.TabIndex = 20
        Me.chkAutoRefresh.Text = "Auto-Refresh Key Map"
        Me.chkAutoRefresh.UseVisualStyleBackColor = False
        '
        'SeriesKeyPropertyPage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.SSTabSeriesKeyProperties)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Label1)
        Me.Name = "SeriesKeyPropertyPage"
        Me.Size = New System.Drawing.Size(440, 450)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SSTabSeriesKeyProperties.ResumeLayout(False)
        Me.TabPage0.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        CType(Me.picSymbol, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents SSTabSeriesKeyProperties As System.Windows.Forms.TabControl
    Public WithEvents TabPage0 As System.Windows.Forms.TabPage
    Public WithEvents cmbMapSeriesFrame As System.Windows.Forms.ComboBox
    Public WithEvents CmbTemplate As System.Windows.Forms.ComboBox
    Public WithEvents cmbSection As System.Windows.Forms.ComboBox
    Public WithEvents Label5 As System.Windows.Forms.Label
    Public WithEvents Label10 As System.Windows.Forms.Label
    Public WithEvents Label7 As System.Windows.Forms.Label
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents TabPage1 As System.Windows.Forms.TabPage
    Public WithEvents txtAngle As System.Windows.Forms.TextBox
    Public WithEvents cmbAlignment As System.Windows.Forms.ComboBox
    Public WithEvents cmdProps As System.Windows.Forms.Button
    Public WithEvents picSymbol As System.Windows.Forms.PictureBox
    Public WithEvents cmdExpression As System.Windows.Forms.Button
    Public WithEvents txtExpression As System.Windows.Forms.TextBox
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents Label31 As System.Windows.Forms.Label
    Public WithEvents Label16 As System.Windows.Forms.Label
    Public WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents Label8 As System.Windows.Forms.Label
    Public WithEvents TabPage2 As System.Windows.Forms.TabPage
    Public WithEvents Label35 As System.Windows.Forms.Label
    Public WithEvents chkAutoRefresh As System.Windows.Forms.CheckBox

End Class
