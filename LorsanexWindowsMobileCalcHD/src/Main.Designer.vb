<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Main
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ToolsPanel = New System.Windows.Forms.Panel()
        Me.FormulaPanel = New System.Windows.Forms.Panel()
        Me.FormulaMenu = New System.Windows.Forms.ContextMenu()
        Me.FormulaCopyMenuItem = New System.Windows.Forms.MenuItem()
        Me.ClearMenuItem = New System.Windows.Forms.MenuItem()
        Me.ResultPanel = New System.Windows.Forms.Panel()
        Me.ResultMenu = New System.Windows.Forms.ContextMenu()
        Me.ResultCopyMenuItem = New System.Windows.Forms.MenuItem()
        Me.InsideBracketMenuItem = New System.Windows.Forms.MenuItem()
        Me.AddLastAnswerMenuItem = New System.Windows.Forms.MenuItem()
        Me.SuspendLayout()
        '
        'ToolsPanel
        '
        Me.ToolsPanel.BackColor = System.Drawing.Color.Black
        Me.ToolsPanel.Location = New System.Drawing.Point(0, 200)
        Me.ToolsPanel.Name = "ToolsPanel"
        Me.ToolsPanel.Size = New System.Drawing.Size(480, 600)
        '
        'FormulaPanel
        '
        Me.FormulaPanel.BackColor = System.Drawing.SystemColors.ControlText
        Me.FormulaPanel.ContextMenu = Me.FormulaMenu
        Me.FormulaPanel.Location = New System.Drawing.Point(0, 0)
        Me.FormulaPanel.Name = "FormulaPanel"
        Me.FormulaPanel.Size = New System.Drawing.Size(480, 80)
        '
        'FormulaMenu
        '
        Me.FormulaMenu.MenuItems.Add(Me.FormulaCopyMenuItem)
        Me.FormulaMenu.MenuItems.Add(Me.ClearMenuItem)
        Me.FormulaMenu.MenuItems.Add(Me.InsideBracketMenuItem)
        Me.FormulaMenu.MenuItems.Add(Me.AddLastAnswerMenuItem)
        '
        'FormulaCopyMenuItem
        '
        Me.FormulaCopyMenuItem.Text = "Copy"
        '
        'ClearMenuItem
        '
        Me.ClearMenuItem.Text = "Clear"
        '
        'ResultPanel
        '
        Me.ResultPanel.BackColor = System.Drawing.Color.Black
        Me.ResultPanel.ContextMenu = Me.ResultMenu
        Me.ResultPanel.Location = New System.Drawing.Point(0, 80)
        Me.ResultPanel.Name = "ResultPanel"
        Me.ResultPanel.Size = New System.Drawing.Size(480, 120)
        '
        'ResultMenu
        '
        Me.ResultMenu.MenuItems.Add(Me.ResultCopyMenuItem)
        '
        'ResultCopyMenuItem
        '
        Me.ResultCopyMenuItem.Text = "Copy"
        '
        'InsideBracketMenuItem
        '
        Me.InsideBracketMenuItem.Text = "Inside Bracket"
        '
        'AddLastAnswerMenuItem
        '
        Me.AddLastAnswerMenuItem.Text = "Add Last Answer"
        '
        'Main
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(480, 800)
        Me.Controls.Add(Me.ResultPanel)
        Me.Controls.Add(Me.FormulaPanel)
        Me.Controls.Add(Me.ToolsPanel)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "Main"
        Me.Text = "CalcHD"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ToolsPanel As System.Windows.Forms.Panel
    Friend WithEvents FormulaPanel As System.Windows.Forms.Panel
    Friend WithEvents ResultPanel As System.Windows.Forms.Panel
    Friend WithEvents ResultMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents ResultCopyMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents FormulaMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents FormulaCopyMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents ClearMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents InsideBracketMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents AddLastAnswerMenuItem As System.Windows.Forms.MenuItem

End Class
