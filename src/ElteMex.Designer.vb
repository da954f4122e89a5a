<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ElteMex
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

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    Friend WithEvents _TB_Dt As System.Windows.Forms.MaskedTextBox
    Friend WithEvents _CMS As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents _MI_Null As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _MI_Today As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _MI_Yesterday As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _MI_Tommorrow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _MI_MonthAfter As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _L_Gen As System.Windows.Forms.Label
    Friend WithEvents _P_UI As System.Windows.Forms.Panel

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me._TB_Dt = New System.Windows.Forms.MaskedTextBox()
        Me._CMS = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me._MI_Null = New System.Windows.Forms.ToolStripMenuItem()
        Me._MI_Today = New System.Windows.Forms.ToolStripMenuItem()
        Me._MI_Yesterday = New System.Windows.Forms.ToolStripMenuItem()
        Me._MI_Tommorrow = New System.Windows.Forms.ToolStripMenuItem()
        Me._MI_MonthAfter = New System.Windows.Forms.ToolStripMenuItem()
        Me._L_Gen = New System.Windows.Forms.Label()
        Me._P_UI = New System.Windows.Forms.Panel()
        Me._CMS.SuspendLayout()
        Me._P_UI.SuspendLayout()
        Me.SuspendLayout()
        '
        '_TB_Dt
        '
        Me._TB_Dt.AllowPromptAsInput = False
        Me._TB_Dt.BackColor = System.Drawing.Color.White
        Me._TB_Dt.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me._TB_Dt.ContextMenuStrip = Me._CMS
        Me._TB_Dt.CutCopyMaskFormat = System.Windows.Forms.MaskFormat.ExcludePromptAndLiterals
        Me._TB_Dt.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me._TB_Dt.ImeMode = System.Windows.Forms.ImeMode.Off
        Me._TB_Dt.InsertKeyMode = System.Windows.Forms.InsertKeyMode.Overwrite
        Me._TB_Dt.Location = New System.Drawing.Point(16, 0)
        Me._TB_Dt.Margin = New System.Windows.Forms.Padding(0)
        Me._TB_Dt.Mask = "00/00/00"
        Me._TB_Dt.Name = "_TB_Dt"
        Me._TB_Dt.ResetOnPrompt = False
        Me._TB_Dt.ResetOnSpace = False
        Me._TB_Dt.Size = New System.Drawing.Size(58, 12)
        Me._TB_Dt.TabIndex = 3
        Me._TB_Dt.Text = "000000"
        Me._TB_Dt.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me._TB_Dt.TextMaskFormat = System.Windows.Forms.MaskFormat.ExcludePromptAndLiterals
        '
        '_CMS
        '
        Me._CMS.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._MI_Null, Me._MI_Today, Me._MI_Yesterday, Me._MI_Tommorrow, Me._MI_MonthAfter})
        Me._CMS.Name = "_CMS"
        Me._CMS.Size = New System.Drawing.Size(109, 114)
        '
        '_MI_Null
        '
        Me._MI_Null.Name = "_MI_Null"
        Me._MI_Null.Size = New System.Drawing.Size(108, 22)
        Me._MI_Null.Text = "値無し"
        '
        '_MI_Today
        '
        Me._MI_Today.Name = "_MI_Today"
        Me._MI_Today.Size = New System.Drawing.Size(108, 22)
        Me._MI_Today.Text = "今日"
        '
        '_MI_Yesterday
        '
        Me._MI_Yesterday.Name = "_MI_Yesterday"
        Me._MI_Yesterday.Size = New System.Drawing.Size(108, 22)
        Me._MI_Yesterday.Text = "昨日"
        '
        '_MI_Tommorrow
        '
        Me._MI_Tommorrow.Name = "_MI_Tommorrow"
        Me._MI_Tommorrow.Size = New System.Drawing.Size(108, 22)
        Me._MI_Tommorrow.Text = "明日"
        '
        '_MI_MonthAfter
        '
        Me._MI_MonthAfter.Name = "_MI_MonthAfter"
        Me._MI_MonthAfter.Size = New System.Drawing.Size(108, 22)
        Me._MI_MonthAfter.Text = "1ヶ月後"
        '
        '_L_Gen
        '
        Me._L_Gen.AutoSize = True
        Me._L_Gen.BackColor = System.Drawing.Color.White
        Me._L_Gen.ContextMenuStrip = Me._CMS
        Me._L_Gen.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me._L_Gen.Location = New System.Drawing.Point(0, -2)
        Me._L_Gen.Margin = New System.Windows.Forms.Padding(0)
        Me._L_Gen.Name = "_L_Gen"
        Me._L_Gen.Size = New System.Drawing.Size(14, 12)
        Me._L_Gen.TabIndex = 4
        Me._L_Gen.Text = "R"
        Me._L_Gen.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        '_P_UI
        '
        Me._P_UI.BackColor = System.Drawing.Color.White
        Me._P_UI.Controls.Add(Me._L_Gen)
        Me._P_UI.Controls.Add(Me._TB_Dt)
        Me._P_UI.Dock = System.Windows.Forms.DockStyle.Fill
        Me._P_UI.Location = New System.Drawing.Point(0, 0)
        Me._P_UI.Margin = New System.Windows.Forms.Padding(0)
        Me._P_UI.Name = "_P_UI"
        Me._P_UI.Size = New System.Drawing.Size(76, 16)
        Me._P_UI.TabIndex = 5
        '
        '_ElteMex
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.Color.White
        Me.ContextMenuStrip = Me._CMS
        Me.Controls.Add(Me._P_UI)
        Me.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.Margin = New System.Windows.Forms.Padding(0)
        Me.Name = "_ElteMex"
        Me.Size = New System.Drawing.Size(76, 16)
        Me._CMS.ResumeLayout(False)
        Me._P_UI.ResumeLayout(False)
        Me._P_UI.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
