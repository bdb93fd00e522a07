Option Strict Off
Option Explicit On


Partial Friend Class frmResultText
#Region "Windows フォーム デザイナで生成されたコード "
	'フォームは Dispose をオーバーライドしてコンポーネントリストをクリーンアップします。
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
	' Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents txtData As System.Windows.Forms.TextBox
	Public WithEvents M_F_Print As System.Windows.Forms.MenuItem
	Public WithEvents M_F_Null As System.Windows.Forms.MenuItem
	Public WithEvents M_F_eXit As System.Windows.Forms.MenuItem
	Public WithEvents M_File As System.Windows.Forms.MenuItem
	Public WithEvents M_E_Acopy As System.Windows.Forms.MenuItem
	Public WithEvents M_E_Copy As System.Windows.Forms.MenuItem
	Public WithEvents M_E_cuT As System.Windows.Forms.MenuItem
	Public WithEvents M_E_Paste As System.Windows.Forms.MenuItem
	Public WithEvents M_Edit As System.Windows.Forms.MenuItem
	Public WithEvents M_W_Cascade As System.Windows.Forms.MenuItem
	Public WithEvents M_W_Tile As System.Windows.Forms.MenuItem
	Public WithEvents M_Window As System.Windows.Forms.MenuItem
    Public MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents M_F_PSetup As System.Windows.Forms.MenuItem
    Public WithEvents M_F_Save As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents PrintDocument1 As System.Drawing.Printing.PrintDocument
    Friend WithEvents PrintDialog1 As System.Windows.Forms.PrintDialog
    Friend WithEvents PageSetupDialog1 As System.Windows.Forms.PageSetupDialog
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents M_F_Overwrite As System.Windows.Forms.MenuItem
    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmResultText))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtData = New System.Windows.Forms.TextBox()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu(Me.components)
        Me.M_File = New System.Windows.Forms.MenuItem()
        Me.M_F_Overwrite = New System.Windows.Forms.MenuItem()
        Me.M_F_Save = New System.Windows.Forms.MenuItem()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.M_F_PSetup = New System.Windows.Forms.MenuItem()
        Me.M_F_Print = New System.Windows.Forms.MenuItem()
        Me.M_F_Null = New System.Windows.Forms.MenuItem()
        Me.M_F_eXit = New System.Windows.Forms.MenuItem()
        Me.M_Edit = New System.Windows.Forms.MenuItem()
        Me.M_E_Acopy = New System.Windows.Forms.MenuItem()
        Me.M_E_Copy = New System.Windows.Forms.MenuItem()
        Me.M_E_cuT = New System.Windows.Forms.MenuItem()
        Me.M_E_Paste = New System.Windows.Forms.MenuItem()
        Me.M_Window = New System.Windows.Forms.MenuItem()
        Me.M_W_Cascade = New System.Windows.Forms.MenuItem()
        Me.M_W_Tile = New System.Windows.Forms.MenuItem()
        Me.MenuItem2 = New System.Windows.Forms.MenuItem()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.PrintDocument1 = New System.Drawing.Printing.PrintDocument()
        Me.PrintDialog1 = New System.Windows.Forms.PrintDialog()
        Me.PageSetupDialog1 = New System.Windows.Forms.PageSetupDialog()
        Me.SuspendLayout()
        '
        'txtData
        '
        Me.txtData.AcceptsReturn = True
        Me.txtData.AcceptsTab = True
        Me.txtData.BackColor = System.Drawing.SystemColors.Window
        Me.txtData.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtData.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtData.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtData.Location = New System.Drawing.Point(8, 8)
        Me.txtData.MaxLength = 0
        Me.txtData.Multiline = True
        Me.txtData.Name = "txtData"
        Me.txtData.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtData.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtData.Size = New System.Drawing.Size(385, 245)
        Me.txtData.TabIndex = 0
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.M_File, Me.M_Edit, Me.M_Window, Me.MenuItem2})
        '
        'M_File
        '
        Me.M_File.Index = 0
        Me.M_File.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.M_F_Overwrite, Me.M_F_Save, Me.MenuItem1, Me.M_F_PSetup, Me.M_F_Print, Me.M_F_Null, Me.M_F_eXit})
        Me.M_File.Text = "File(&F)"
        '
        'M_F_Overwrite
        '
        Me.M_F_Overwrite.Index = 0
        Me.M_F_Overwrite.Text = "Overwrite(W)"
        '
        'M_F_Save
        '
        Me.M_F_Save.Index = 1
        Me.M_F_Save.Text = "Save as(&S)"
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 2
        Me.MenuItem1.Text = "-"
        '
        'M_F_PSetup
        '
        Me.M_F_PSetup.Index = 3
        Me.M_F_PSetup.Text = "Page Set(&Q)"
        '
        'M_F_Print
        '
        Me.M_F_Print.Index = 4
        Me.M_F_Print.Text = "Print(&P)"
        '
        'M_F_Null
        '
        Me.M_F_Null.Index = 5
        Me.M_F_Null.Text = "-"
        '
        'M_F_eXit
        '
        Me.M_F_eXit.Index = 6
        Me.M_F_eXit.Text = "Exit(&X)"
        '
        'M_Edit
        '
        Me.M_Edit.Index = 1
        Me.M_Edit.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.M_E_Acopy, Me.M_E_Copy, Me.M_E_cuT, Me.M_E_Paste})
        Me.M_Edit.Text = "Edit(&E)"
        '
        'M_E_Acopy
        '
        Me.M_E_Acopy.Index = 0
        Me.M_E_Acopy.Text = "All Copy(&A)"
        '
        'M_E_Copy
        '
        Me.M_E_Copy.Index = 1
        Me.M_E_Copy.Text = "Copy(&C)"
        '
        'M_E_cuT
        '
        Me.M_E_cuT.Index = 2
        Me.M_E_cuT.Text = "Cut(&T)"
        '
        'M_E_Paste
        '
        Me.M_E_Paste.Index = 3
        Me.M_E_Paste.Text = "Paste(&P)"
        '
        'M_Window
        '
        Me.M_Window.Enabled = False
        Me.M_Window.Index = 2
        Me.M_Window.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.M_W_Cascade, Me.M_W_Tile})
        Me.M_Window.Text = "Window(&W)"
        Me.M_Window.Visible = False
        '
        'M_W_Cascade
        '
        Me.M_W_Cascade.Index = 0
        Me.M_W_Cascade.Text = "Cascade(&C)"
        '
        'M_W_Tile
        '
        Me.M_W_Tile.Index = 1
        Me.M_W_Tile.Text = "Tile(&T)"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 3
        Me.MenuItem2.Text = "[Result Text]"
        '
        'frmResultText
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(462, 265)
        Me.Controls.Add(Me.txtData)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(340, 184)
        Me.Menu = Me.MainMenu1
        Me.Name = "frmResultText"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Result Text"
        Me.ResumeLayout(False)

    End Sub
#End Region 
End Class
