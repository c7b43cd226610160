<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class Form1
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.btnStart = New System.Windows.Forms.Button
        Me.btnEnd = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnSelFile = New System.Windows.Forms.Button
        Me.txtAmazonFile = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'btnStart
        '
        Me.btnStart.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnStart.Location = New System.Drawing.Point(37, 12)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(112, 32)
        Me.btnStart.TabIndex = 0
        Me.btnStart.Text = "バージョンアップ開始"
        '
        'btnEnd
        '
        Me.btnEnd.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnEnd.Location = New System.Drawing.Point(176, 12)
        Me.btnEnd.Name = "btnEnd"
        Me.btnEnd.Size = New System.Drawing.Size(112, 32)
        Me.btnEnd.TabIndex = 1
        Me.btnEnd.Text = "終了"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 64)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(169, 16)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "AMTSプログラムフォルダー"
        '
        'btnSelFile
        '
        Me.btnSelFile.BackColor = System.Drawing.SystemColors.Control
        Me.btnSelFile.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnSelFile.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnSelFile.ForeColor = System.Drawing.Color.Black
        Me.btnSelFile.Location = New System.Drawing.Point(262, 61)
        Me.btnSelFile.Name = "btnSelFile"
        Me.btnSelFile.Size = New System.Drawing.Size(62, 23)
        Me.btnSelFile.TabIndex = 3
        Me.btnSelFile.Text = "参照"
        Me.btnSelFile.UseVisualStyleBackColor = False
        '
        'txtAmazonFile
        '
        Me.txtAmazonFile.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.txtAmazonFile.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtAmazonFile.Location = New System.Drawing.Point(15, 90)
        Me.txtAmazonFile.Name = "txtAmazonFile"
        Me.txtAmazonFile.ReadOnly = True
        Me.txtAmazonFile.Size = New System.Drawing.Size(309, 20)
        Me.txtAmazonFile.TabIndex = 4
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.ClientSize = New System.Drawing.Size(328, 54)
        Me.Controls.Add(Me.txtAmazonFile)
        Me.Controls.Add(Me.btnSelFile)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnEnd)
        Me.Controls.Add(Me.btnStart)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form1"
        Me.Text = "AMTS PRO バージョンアップツール"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnStart As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnSelFile As System.Windows.Forms.Button
    Friend WithEvents txtAmazonFile As System.Windows.Forms.TextBox
    Friend WithEvents btnEnd As System.Windows.Forms.Button

End Class
