Option Strict On
Option Explicit On

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class KsYearCalendar
    Inherits System.Windows.Forms.UserControl

    'UserControl はコンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.RaltaLia1 = New FendeLin.Grid.RaltaLia()
        Me.SuspendLayout()
        ' 
        ' RaltaLia1
        ' 
        Me.RaltaLia1.Cols = 3
        Me.RaltaLia1.DrawWithScrolling = True
        Me.RaltaLia1.FixedCols = 0
        Me.RaltaLia1.FixedRows = 0
        Me.RaltaLia1.LeftCol = 0
        Me.RaltaLia1.Location = New System.Drawing.Point(0, 3)
        Me.RaltaLia1.Name = "RaltaLia1"
        Me.RaltaLia1.Rows = 3
        Me.RaltaLia1.Size = New System.Drawing.Size(193, 166)
        Me.RaltaLia1.TabIndex = 0
        Me.RaltaLia1.TopRow = 0
        ' 
        ' KsYearCalendar
        ' 
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6F, 12F)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.RaltaLia1)
        Me.Name = "KsYearCalendar"
        Me.Size = New System.Drawing.Size(258, 234)
        Me.ResumeLayout(False)
    End Sub
    Friend WithEvents RaltaLia1 As RaltaLia
End Class
