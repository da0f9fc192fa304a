<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DbGridEx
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me._DGV = New System.Windows.Forms.DataGridView()
        Me._TextE = New System.Windows.Forms.TextBox()
        Me._ComboT = New System.Windows.Forms.TextBox()
        Me._ComboL = New System.Windows.Forms.Label()
        Me._ComboG = New System.Windows.Forms.DataGridView()
        Me._ComboB = New System.Windows.Forms.Button()
        Me._CheckB = New System.Windows.Forms.CheckBox()
        Me._CheckL = New System.Windows.Forms.Label()
        Me._CheckT = New System.Windows.Forms.TextBox()
        Me._Button = New System.Windows.Forms.Button()
        Me._Timer_Cursor = New System.Windows.Forms.Timer(Me.components)
        Me._Timer_Mouse = New System.Windows.Forms.Timer(Me.components)
        Me._TextF = New System.Windows.Forms.TextBox()
        Me._Timer_Combo_Lost = New System.Windows.Forms.Timer(Me.components)
        Me._Timer_Combo_CL = New System.Windows.Forms.Timer(Me.components)
        Me._Timer_Combo_SubClick = New System.Windows.Forms.Timer(Me.components)
        Me._Timer_Button = New System.Windows.Forms.Timer(Me.components)
        Me._Timer_Combo_Text = New System.Windows.Forms.Timer(Me.components)
        Me._Timer_RowChange = New System.Windows.Forms.Timer(Me.components)
        Me._Timer_RecordUpdate = New System.Windows.Forms.Timer(Me.components)
        Me._Timer_ComG_Focus = New System.Windows.Forms.Timer(Me.components)
        CType(Me._DGV, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._ComboG, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        '_DGV
        '
        Me._DGV.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me._DGV.Location = New System.Drawing.Point(0, 0)
        Me._DGV.Name = "_DGV"
        Me._DGV.RowTemplate.Height = 21
        Me._DGV.Size = New System.Drawing.Size(136, 64)
        Me._DGV.TabIndex = 0
        '
        '_TextE
        '
        Me._TextE.Location = New System.Drawing.Point(112, 80)
        Me._TextE.Name = "_TextE"
        Me._TextE.Size = New System.Drawing.Size(56, 19)
        Me._TextE.TabIndex = 1
        '
        '_ComboT
        '
        Me._ComboT.Location = New System.Drawing.Point(16, 80)
        Me._ComboT.Multiline = True
        Me._ComboT.Name = "_ComboT"
        Me._ComboT.Size = New System.Drawing.Size(64, 19)
        Me._ComboT.TabIndex = 2
        '
        '_ComboL
        '
        Me._ComboL.Location = New System.Drawing.Point(16, 104)
        Me._ComboL.Name = "_ComboL"
        Me._ComboL.Size = New System.Drawing.Size(38, 12)
        Me._ComboL.TabIndex = 3
        Me._ComboL.Text = "Label1"
        '
        '_ComboG
        '
        Me._ComboG.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me._ComboG.Location = New System.Drawing.Point(16, 120)
        Me._ComboG.Name = "_ComboG"
        Me._ComboG.RowTemplate.Height = 21
        Me._ComboG.Size = New System.Drawing.Size(48, 24)
        Me._ComboG.TabIndex = 4
        '
        '_ComboB
        '
        Me._ComboB.Font = New System.Drawing.Font("MS UI Gothic", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me._ComboB.Location = New System.Drawing.Point(64, 104)
        Me._ComboB.Name = "_ComboB"
        Me._ComboB.Size = New System.Drawing.Size(20, 32)
        Me._ComboB.TabIndex = 5
        Me._ComboB.TabStop = False
        Me._ComboB.Text = "▼"
        Me._ComboB.UseVisualStyleBackColor = True
        '
        '_CheckB
        '
        Me._CheckB.AutoSize = True
        Me._CheckB.Location = New System.Drawing.Point(96, 176)
        Me._CheckB.Name = "_CheckB"
        Me._CheckB.Size = New System.Drawing.Size(82, 16)
        Me._CheckB.TabIndex = 6
        Me._CheckB.Text = "CheckBox1"
        Me._CheckB.UseVisualStyleBackColor = True
        Me._CheckB.Visible = False
        '
        '_CheckL
        '
        Me._CheckL.AutoSize = True
        Me._CheckL.Location = New System.Drawing.Point(104, 152)
        Me._CheckL.Name = "_CheckL"
        Me._CheckL.Size = New System.Drawing.Size(38, 12)
        Me._CheckL.TabIndex = 7
        Me._CheckL.Text = "Label1"
        Me._CheckL.Visible = False
        '
        '_CheckT
        '
        Me._CheckT.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me._CheckT.Location = New System.Drawing.Point(104, 128)
        Me._CheckT.Name = "_CheckT"
        Me._CheckT.Size = New System.Drawing.Size(64, 12)
        Me._CheckT.TabIndex = 8
        Me._CheckT.Visible = False
        '
        '_Button
        '
        Me._Button.Location = New System.Drawing.Point(160, 16)
        Me._Button.Name = "_Button"
        Me._Button.Size = New System.Drawing.Size(48, 16)
        Me._Button.TabIndex = 9
        Me._Button.Text = "Button1"
        Me._Button.UseVisualStyleBackColor = True
        Me._Button.Visible = False
        '
        '_TextF
        '
        Me._TextF.Location = New System.Drawing.Point(176, 80)
        Me._TextF.Name = "_TextF"
        Me._TextF.Size = New System.Drawing.Size(48, 19)
        Me._TextF.TabIndex = 10
        '
        'DbGridEx
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me._TextF)
        Me.Controls.Add(Me._DGV)
        Me.Controls.Add(Me._Button)
        Me.Controls.Add(Me._CheckT)
        Me.Controls.Add(Me._CheckL)
        Me.Controls.Add(Me._CheckB)
        Me.Controls.Add(Me._ComboB)
        Me.Controls.Add(Me._ComboG)
        Me.Controls.Add(Me._ComboL)
        Me.Controls.Add(Me._ComboT)
        Me.Controls.Add(Me._TextE)
        Me.Name = "DbGridEx"
        Me.Size = New System.Drawing.Size(283, 297)
        CType(Me._DGV, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._ComboG, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents _TextE As System.Windows.Forms.TextBox
    Friend WithEvents _ComboT As System.Windows.Forms.TextBox
    Friend WithEvents _ComboL As System.Windows.Forms.Label
    Friend WithEvents _ComboG As System.Windows.Forms.DataGridView
    Friend WithEvents _ComboB As System.Windows.Forms.Button
    Friend WithEvents _CheckB As System.Windows.Forms.CheckBox
    Friend WithEvents _CheckL As System.Windows.Forms.Label
    Friend WithEvents _CheckT As System.Windows.Forms.TextBox
    Friend WithEvents _Button As System.Windows.Forms.Button
    Friend WithEvents _Timer_Cursor As System.Windows.Forms.Timer
    Friend WithEvents _DGV As System.Windows.Forms.DataGridView
    Friend WithEvents _Timer_Mouse As System.Windows.Forms.Timer
    Friend WithEvents _TextF As System.Windows.Forms.TextBox
    Friend WithEvents _Timer_Combo_Lost As System.Windows.Forms.Timer
    Friend WithEvents _Timer_Combo_CL As System.Windows.Forms.Timer
    Friend WithEvents _Timer_Combo_SubClick As System.Windows.Forms.Timer
    Friend WithEvents _Timer_Button As System.Windows.Forms.Timer
    Friend WithEvents _Timer_Combo_Text As System.Windows.Forms.Timer
    Friend WithEvents _Timer_RowChange As System.Windows.Forms.Timer
    Friend WithEvents _Timer_RecordUpdate As System.Windows.Forms.Timer
    Friend WithEvents _Timer_ComG_Focus As System.Windows.Forms.Timer

End Class
