Partial Class RaltaLia
    Inherits System.Windows.Forms.UserControl

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.VScrollBar1 = New System.Windows.Forms.VScrollBar()
        Me.HScrollBar1 = New System.Windows.Forms.HScrollBar()
        Me.TimerDrag = New System.Windows.Forms.Timer(Me.components)
        Me.TextBoxEditer = New System.Windows.Forms.TextBox()
        Me.ComboBoxEditer = New System.Windows.Forms.ComboBox()
        Me.LabelComboBack = New System.Windows.Forms.Label()
        Me.PrintDocument = New System.Drawing.Printing.PrintDocument()
        Me.KsFloatingTextBox = New FendeLin.Grid.KsFloatingTextBox()
        Me.TimerBlinking = New System.Windows.Forms.Timer(Me.components)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.TextBoxKeyPreview = New System.Windows.Forms.TextBox()
        Me.LabelTip = New System.Windows.Forms.Label()
        Me.LabelToolTip = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'VScrollBar1
        '
        Me.VScrollBar1.Location = New System.Drawing.Point(456, 115)
        Me.VScrollBar1.Name = "VScrollBar1"
        Me.VScrollBar1.Size = New System.Drawing.Size(16, 146)
        Me.VScrollBar1.TabIndex = 0
        '
        'HScrollBar1
        '
        Me.HScrollBar1.Location = New System.Drawing.Point(234, 422)
        Me.HScrollBar1.Name = "HScrollBar1"
        Me.HScrollBar1.Size = New System.Drawing.Size(146, 16)
        Me.HScrollBar1.TabIndex = 1
        '
        'TextBoxEditer
        '
        Me.TextBoxEditer.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBoxEditer.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextBoxEditer.Location = New System.Drawing.Point(92, 126)
        Me.TextBoxEditer.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TextBoxEditer.Multiline = True
        Me.TextBoxEditer.Name = "TextBoxEditer"
        Me.TextBoxEditer.Size = New System.Drawing.Size(99, 24)
        Me.TextBoxEditer.TabIndex = 3
        Me.TextBoxEditer.Text = "TextBoxEditer"
        '
        'ComboBoxEditer
        '
        Me.ComboBoxEditer.FormattingEnabled = True
        Me.ComboBoxEditer.Location = New System.Drawing.Point(92, 25)
        Me.ComboBoxEditer.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.ComboBoxEditer.Name = "ComboBoxEditer"
        Me.ComboBoxEditer.Size = New System.Drawing.Size(129, 23)
        Me.ComboBoxEditer.TabIndex = 5
        Me.ComboBoxEditer.Text = "ComboBoxEditer"
        '
        'LabelComboBack
        '
        Me.LabelComboBack.AutoSize = True
        Me.LabelComboBack.Enabled = False
        Me.LabelComboBack.Location = New System.Drawing.Point(90, 198)
        Me.LabelComboBack.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LabelComboBack.Name = "LabelComboBack"
        Me.LabelComboBack.Size = New System.Drawing.Size(98, 15)
        Me.LabelComboBack.TabIndex = 6
        Me.LabelComboBack.Text = "LabelComboBack"
        '
        'PrintDocument
        '
        '
        'KsFloatingTextBox
        '
        Me.KsFloatingTextBox.BorderAreaColor = System.Drawing.Color.WhiteSmoke
        Me.KsFloatingTextBox.BorderColor = System.Drawing.Color.Black
        Me.KsFloatingTextBox.CloseButtonVisible = False
        Me.KsFloatingTextBox.DotColor = System.Drawing.Color.Black
        Me.KsFloatingTextBox.Location = New System.Drawing.Point(92, 58)
        Me.KsFloatingTextBox.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.KsFloatingTextBox.Name = "KsFloatingTextBox"
        Me.KsFloatingTextBox.Size = New System.Drawing.Size(146, 61)
        Me.KsFloatingTextBox.TabIndex = 0
        Me.KsFloatingTextBox.TextValue = "KsFloatingTextBox1"
        '
        'TimerBlinking
        '
        Me.TimerBlinking.Interval = 1000
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.ImageScalingSize = New System.Drawing.Size(36, 36)
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(61, 4)
        '
        'TextBoxKeyPreview
        '
        Me.TextBoxKeyPreview.Location = New System.Drawing.Point(244, 175)
        Me.TextBoxKeyPreview.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TextBoxKeyPreview.Name = "TextBoxKeyPreview"
        Me.TextBoxKeyPreview.Size = New System.Drawing.Size(82, 23)
        Me.TextBoxKeyPreview.TabIndex = 8
        '
        'LabelTip
        '
        Me.LabelTip.AutoSize = True
        Me.LabelTip.Location = New System.Drawing.Point(99, 284)
        Me.LabelTip.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LabelTip.Name = "LabelTip"
        Me.LabelTip.Size = New System.Drawing.Size(51, 15)
        Me.LabelTip.TabIndex = 9
        Me.LabelTip.Text = "LabelTip"
        '
        'LabelToolTip
        '
        Me.LabelToolTip.AutoSize = True
        Me.LabelToolTip.Location = New System.Drawing.Point(121, 336)
        Me.LabelToolTip.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LabelToolTip.Name = "LabelToolTip"
        Me.LabelToolTip.Size = New System.Drawing.Size(73, 15)
        Me.LabelToolTip.TabIndex = 10
        Me.LabelToolTip.Text = "LabelToolTip"
        '
        'RaltaLia
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.LabelToolTip)
        Me.Controls.Add(Me.LabelTip)
        Me.Controls.Add(Me.TextBoxKeyPreview)
        Me.Controls.Add(Me.ComboBoxEditer)
        Me.Controls.Add(Me.KsFloatingTextBox)
        Me.Controls.Add(Me.TextBoxEditer)
        Me.Controls.Add(Me.HScrollBar1)
        Me.Controls.Add(Me.VScrollBar1)
        Me.Controls.Add(Me.LabelComboBack)
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Name = "RaltaLia"
        Me.Size = New System.Drawing.Size(522, 496)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
