<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormMain
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormMain))
        Me.ヘルプHToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.操作説明MToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.バージョン情報AToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BtnJudge = New System.Windows.Forms.Button()
        Me.LblAdvice = New System.Windows.Forms.Label()
        Me.LblAns = New System.Windows.Forms.Label()
        Me.LblProcess = New System.Windows.Forms.Label()
        Me.LblPolyMul = New System.Windows.Forms.Label()
        Me.TxtMyAns = New System.Windows.Forms.TextBox()
        Me.BtnNext = New System.Windows.Forms.Button()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.ファイルFToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.もう一度AToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.閉じるCToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ツールTToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ソフトウェアキーボードKToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.問題シートToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TxtEq = New System.Windows.Forms.TextBox()
        Me.BtnStart = New System.Windows.Forms.Button()
        Me.BtnThrough = New System.Windows.Forms.Button()
        Me.LblRemain = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.LblDmy = New System.Windows.Forms.Label()
        Me.PicProcess = New System.Windows.Forms.PictureBox()
        Me.VSBProcess = New System.Windows.Forms.VScrollBar()
        Me.PicAdvice = New System.Windows.Forms.PictureBox()
        Me.VSBAdvice = New System.Windows.Forms.VScrollBar()
        Me.MenuStrip1.SuspendLayout()
        CType(Me.PicProcess, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PicAdvice, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ヘルプHToolStripMenuItem
        '
        Me.ヘルプHToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.操作説明MToolStripMenuItem, Me.バージョン情報AToolStripMenuItem})
        Me.ヘルプHToolStripMenuItem.Name = "ヘルプHToolStripMenuItem"
        Me.ヘルプHToolStripMenuItem.Size = New System.Drawing.Size(65, 19)
        Me.ヘルプHToolStripMenuItem.Text = "ヘルプ(&H)"
        '
        '操作説明MToolStripMenuItem
        '
        Me.操作説明MToolStripMenuItem.Name = "操作説明MToolStripMenuItem"
        Me.操作説明MToolStripMenuItem.Size = New System.Drawing.Size(180, 22)
        Me.操作説明MToolStripMenuItem.Text = "操作説明(&M)"
        '
        'バージョン情報AToolStripMenuItem
        '
        Me.バージョン情報AToolStripMenuItem.Name = "バージョン情報AToolStripMenuItem"
        Me.バージョン情報AToolStripMenuItem.Size = New System.Drawing.Size(180, 22)
        Me.バージョン情報AToolStripMenuItem.Text = "バージョン情報(&A)"
        '
        'BtnJudge
        '
        Me.BtnJudge.Font = New System.Drawing.Font("メイリオ", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.BtnJudge.Location = New System.Drawing.Point(405, 360)
        Me.BtnJudge.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BtnJudge.Name = "BtnJudge"
        Me.BtnJudge.Size = New System.Drawing.Size(70, 25)
        Me.BtnJudge.TabIndex = 320
        Me.BtnJudge.Text = "解　答"
        Me.BtnJudge.UseVisualStyleBackColor = True
        '
        'LblAdvice
        '
        Me.LblAdvice.AutoSize = True
        Me.LblAdvice.Font = New System.Drawing.Font("メイリオ", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.LblAdvice.Location = New System.Drawing.Point(402, 89)
        Me.LblAdvice.Name = "LblAdvice"
        Me.LblAdvice.Size = New System.Drawing.Size(68, 18)
        Me.LblAdvice.TabIndex = 319
        Me.LblAdvice.Text = "アドバイス"
        '
        'LblAns
        '
        Me.LblAns.AutoSize = True
        Me.LblAns.Font = New System.Drawing.Font("メイリオ", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.LblAns.Location = New System.Drawing.Point(405, 304)
        Me.LblAns.Name = "LblAns"
        Me.LblAns.Size = New System.Drawing.Size(44, 18)
        Me.LblAns.TabIndex = 318
        Me.LblAns.Text = "解答欄"
        '
        'LblProcess
        '
        Me.LblProcess.AutoSize = True
        Me.LblProcess.Font = New System.Drawing.Font("メイリオ", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.LblProcess.Location = New System.Drawing.Point(12, 89)
        Me.LblProcess.Name = "LblProcess"
        Me.LblProcess.Size = New System.Drawing.Size(44, 18)
        Me.LblProcess.TabIndex = 317
        Me.LblProcess.Text = "解き方"
        '
        'LblPolyMul
        '
        Me.LblPolyMul.AutoSize = True
        Me.LblPolyMul.Font = New System.Drawing.Font("メイリオ", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.LblPolyMul.Location = New System.Drawing.Point(12, 34)
        Me.LblPolyMul.Name = "LblPolyMul"
        Me.LblPolyMul.Size = New System.Drawing.Size(68, 18)
        Me.LblPolyMul.TabIndex = 316
        Me.LblPolyMul.Text = "多項式の積"
        '
        'TxtMyAns
        '
        Me.TxtMyAns.Font = New System.Drawing.Font("メイリオ", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TxtMyAns.Location = New System.Drawing.Point(405, 326)
        Me.TxtMyAns.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.TxtMyAns.Name = "TxtMyAns"
        Me.TxtMyAns.Size = New System.Drawing.Size(222, 25)
        Me.TxtMyAns.TabIndex = 313
        '
        'BtnNext
        '
        Me.BtnNext.Font = New System.Drawing.Font("メイリオ", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.BtnNext.Location = New System.Drawing.Point(405, 262)
        Me.BtnNext.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BtnNext.Name = "BtnNext"
        Me.BtnNext.Size = New System.Drawing.Size(70, 25)
        Me.BtnNext.TabIndex = 310
        Me.BtnNext.Text = "次　へ"
        Me.BtnNext.UseVisualStyleBackColor = True
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ファイルFToolStripMenuItem, Me.ツールTToolStripMenuItem, Me.ヘルプHToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Padding = New System.Windows.Forms.Padding(7, 3, 0, 3)
        Me.MenuStrip1.Size = New System.Drawing.Size(698, 25)
        Me.MenuStrip1.TabIndex = 315
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'ファイルFToolStripMenuItem
        '
        Me.ファイルFToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.もう一度AToolStripMenuItem, Me.閉じるCToolStripMenuItem})
        Me.ファイルFToolStripMenuItem.Name = "ファイルFToolStripMenuItem"
        Me.ファイルFToolStripMenuItem.Size = New System.Drawing.Size(67, 19)
        Me.ファイルFToolStripMenuItem.Text = "ファイル(&F)"
        '
        'もう一度AToolStripMenuItem
        '
        Me.もう一度AToolStripMenuItem.Name = "もう一度AToolStripMenuItem"
        Me.もう一度AToolStripMenuItem.Size = New System.Drawing.Size(180, 22)
        Me.もう一度AToolStripMenuItem.Text = "もう一度(&A)"
        '
        '閉じるCToolStripMenuItem
        '
        Me.閉じるCToolStripMenuItem.Name = "閉じるCToolStripMenuItem"
        Me.閉じるCToolStripMenuItem.Size = New System.Drawing.Size(180, 22)
        Me.閉じるCToolStripMenuItem.Text = "閉じる(&C)"
        '
        'ツールTToolStripMenuItem
        '
        Me.ツールTToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ソフトウェアキーボードKToolStripMenuItem, Me.問題シートToolStripMenuItem})
        Me.ツールTToolStripMenuItem.Name = "ツールTToolStripMenuItem"
        Me.ツールTToolStripMenuItem.Size = New System.Drawing.Size(60, 19)
        Me.ツールTToolStripMenuItem.Text = "ツール(&T)"
        '
        'ソフトウェアキーボードKToolStripMenuItem
        '
        Me.ソフトウェアキーボードKToolStripMenuItem.Name = "ソフトウェアキーボードKToolStripMenuItem"
        Me.ソフトウェアキーボードKToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.ソフトウェアキーボードKToolStripMenuItem.Text = "ソフトウェアキーボード(&K)"
        '
        '問題シートToolStripMenuItem
        '
        Me.問題シートToolStripMenuItem.Name = "問題シートToolStripMenuItem"
        Me.問題シートToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.問題シートToolStripMenuItem.Text = "問題シート(&P)"
        '
        'TxtEq
        '
        Me.TxtEq.Font = New System.Drawing.Font("メイリオ", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TxtEq.Location = New System.Drawing.Point(12, 56)
        Me.TxtEq.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.TxtEq.Name = "TxtEq"
        Me.TxtEq.Size = New System.Drawing.Size(222, 25)
        Me.TxtEq.TabIndex = 309
        '
        'BtnStart
        '
        Me.BtnStart.Font = New System.Drawing.Font("メイリオ", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.BtnStart.Location = New System.Drawing.Point(405, 224)
        Me.BtnStart.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BtnStart.Name = "BtnStart"
        Me.BtnStart.Size = New System.Drawing.Size(70, 25)
        Me.BtnStart.TabIndex = 311
        Me.BtnStart.Text = "開　始"
        Me.BtnStart.UseVisualStyleBackColor = True
        '
        'BtnThrough
        '
        Me.BtnThrough.Font = New System.Drawing.Font("メイリオ", 9.0!)
        Me.BtnThrough.Location = New System.Drawing.Point(486, 361)
        Me.BtnThrough.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BtnThrough.Name = "BtnThrough"
        Me.BtnThrough.Size = New System.Drawing.Size(80, 25)
        Me.BtnThrough.TabIndex = 321
        Me.BtnThrough.Text = "スルー"
        Me.BtnThrough.UseVisualStyleBackColor = True
        '
        'LblRemain
        '
        Me.LblRemain.AutoSize = True
        Me.LblRemain.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LblRemain.Location = New System.Drawing.Point(455, 304)
        Me.LblRemain.Name = "LblRemain"
        Me.LblRemain.Size = New System.Drawing.Size(69, 18)
        Me.LblRemain.TabIndex = 322
        Me.LblRemain.Text = "LblRemain"
        '
        'LblDmy
        '
        Me.LblDmy.AutoSize = True
        Me.LblDmy.Location = New System.Drawing.Point(498, 231)
        Me.LblDmy.Name = "LblDmy"
        Me.LblDmy.Size = New System.Drawing.Size(53, 18)
        Me.LblDmy.TabIndex = 323
        Me.LblDmy.Text = "LblDmy"
        '
        'PicProcess
        '
        Me.PicProcess.BackColor = System.Drawing.SystemColors.Window
        Me.PicProcess.Location = New System.Drawing.Point(12, 112)
        Me.PicProcess.Name = "PicProcess"
        Me.PicProcess.Size = New System.Drawing.Size(370, 285)
        Me.PicProcess.TabIndex = 324
        Me.PicProcess.TabStop = False
        '
        'VSBProcess
        '
        Me.VSBProcess.Location = New System.Drawing.Point(365, 129)
        Me.VSBProcess.Name = "VSBProcess"
        Me.VSBProcess.Size = New System.Drawing.Size(17, 80)
        Me.VSBProcess.TabIndex = 325
        '
        'PicAdvice
        '
        Me.PicAdvice.BackColor = System.Drawing.SystemColors.Window
        Me.PicAdvice.Location = New System.Drawing.Point(405, 112)
        Me.PicAdvice.Name = "PicAdvice"
        Me.PicAdvice.Size = New System.Drawing.Size(293, 97)
        Me.PicAdvice.TabIndex = 326
        Me.PicAdvice.TabStop = False
        '
        'VSBAdvice
        '
        Me.VSBAdvice.Location = New System.Drawing.Point(681, 129)
        Me.VSBAdvice.Name = "VSBAdvice"
        Me.VSBAdvice.Size = New System.Drawing.Size(17, 80)
        Me.VSBAdvice.TabIndex = 327
        '
        'FormMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(698, 409)
        Me.Controls.Add(Me.VSBAdvice)
        Me.Controls.Add(Me.PicAdvice)
        Me.Controls.Add(Me.VSBProcess)
        Me.Controls.Add(Me.PicProcess)
        Me.Controls.Add(Me.LblDmy)
        Me.Controls.Add(Me.LblRemain)
        Me.Controls.Add(Me.BtnThrough)
        Me.Controls.Add(Me.BtnJudge)
        Me.Controls.Add(Me.LblAdvice)
        Me.Controls.Add(Me.LblAns)
        Me.Controls.Add(Me.LblProcess)
        Me.Controls.Add(Me.LblPolyMul)
        Me.Controls.Add(Me.TxtMyAns)
        Me.Controls.Add(Me.BtnNext)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.TxtEq)
        Me.Controls.Add(Me.BtnStart)
        Me.Font = New System.Drawing.Font("メイリオ", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "FormMain"
        Me.Text = "多項式の乗法指南"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        CType(Me.PicProcess, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PicAdvice, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ヘルプHToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents 操作説明MToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents バージョン情報AToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents BtnJudge As Button
    Friend WithEvents LblAdvice As Label
    Friend WithEvents LblAns As Label
    Friend WithEvents LblProcess As Label
    Friend WithEvents LblPolyMul As Label
    Friend WithEvents TxtMyAns As TextBox
    Friend WithEvents BtnNext As Button
    Friend WithEvents MenuStrip1 As MenuStrip
    Friend WithEvents ファイルFToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents もう一度AToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents 閉じるCToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents TxtEq As TextBox
    Friend WithEvents BtnStart As Button
    Friend WithEvents BtnThrough As Button
    Friend WithEvents LblRemain As Label
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents ツールTToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ソフトウェアキーボードKToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents 問題シートToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents LblDmy As Label
    Friend WithEvents PicProcess As PictureBox
    Friend WithEvents VSBProcess As VScrollBar
    Friend WithEvents PicAdvice As PictureBox
    Friend WithEvents VSBAdvice As VScrollBar
End Class
