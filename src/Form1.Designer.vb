<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.treeIni = New System.Windows.Forms.TreeView()
        Me.contextMenuTree = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.menuDeleteSection = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuDeleteKey = New System.Windows.Forms.ToolStripMenuItem()
        Me.txtValue = New System.Windows.Forms.TextBox()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.btnAddSection = New System.Windows.Forms.Button()
        Me.btnAddKey = New System.Windows.Forms.Button()
        Me.txtSearch = New System.Windows.Forms.TextBox()
        Me.btnSearch = New System.Windows.Forms.Button()
        Me.btnReload = New System.Windows.Forms.Button()
        Me.chkSortBeforeSave = New System.Windows.Forms.CheckBox()
        Me.btnExportJson = New System.Windows.Forms.Button()
        Me.btnOpen = New System.Windows.Forms.Button()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.contextMenuTree.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'treeIni
        '
        Me.treeIni.ContextMenuStrip = Me.contextMenuTree
        Me.treeIni.Location = New System.Drawing.Point(12, 12)
        Me.treeIni.Name = "treeIni"
        Me.treeIni.Size = New System.Drawing.Size(450, 538)
        Me.treeIni.TabIndex = 0
        '
        'contextMenuTree
        '
        Me.contextMenuTree.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.contextMenuTree.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuDeleteSection, Me.menuDeleteKey})
        Me.contextMenuTree.Name = "ContextMenuStrip1"
        Me.contextMenuTree.Size = New System.Drawing.Size(176, 52)
        '
        'menuDeleteSection
        '
        Me.menuDeleteSection.Name = "menuDeleteSection"
        Me.menuDeleteSection.Size = New System.Drawing.Size(175, 24)
        Me.menuDeleteSection.Text = "Delete Section"
        '
        'menuDeleteKey
        '
        Me.menuDeleteKey.Name = "menuDeleteKey"
        Me.menuDeleteKey.Size = New System.Drawing.Size(175, 24)
        Me.menuDeleteKey.Text = "Delete Key"
        '
        'txtValue
        '
        Me.txtValue.Location = New System.Drawing.Point(12, 566)
        Me.txtValue.Name = "txtValue"
        Me.txtValue.Size = New System.Drawing.Size(753, 30)
        Me.txtValue.TabIndex = 1
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(468, 51)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(135, 33)
        Me.btnSave.TabIndex = 2
        Me.btnSave.Text = "Save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'btnAddSection
        '
        Me.btnAddSection.Location = New System.Drawing.Point(469, 90)
        Me.btnAddSection.Name = "btnAddSection"
        Me.btnAddSection.Size = New System.Drawing.Size(135, 33)
        Me.btnAddSection.TabIndex = 3
        Me.btnAddSection.Text = "Add Section"
        Me.btnAddSection.UseVisualStyleBackColor = True
        '
        'btnAddKey
        '
        Me.btnAddKey.Location = New System.Drawing.Point(467, 129)
        Me.btnAddKey.Name = "btnAddKey"
        Me.btnAddKey.Size = New System.Drawing.Size(136, 33)
        Me.btnAddKey.TabIndex = 4
        Me.btnAddKey.Text = "Add Key/Value"
        Me.btnAddKey.UseVisualStyleBackColor = True
        '
        'txtSearch
        '
        Me.txtSearch.Location = New System.Drawing.Point(467, 285)
        Me.txtSearch.Name = "txtSearch"
        Me.txtSearch.Size = New System.Drawing.Size(297, 30)
        Me.txtSearch.TabIndex = 5
        '
        'btnSearch
        '
        Me.btnSearch.Location = New System.Drawing.Point(469, 246)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(135, 33)
        Me.btnSearch.TabIndex = 6
        Me.btnSearch.Text = "Search"
        Me.btnSearch.UseVisualStyleBackColor = True
        '
        'btnReload
        '
        Me.btnReload.Location = New System.Drawing.Point(468, 168)
        Me.btnReload.Name = "btnReload"
        Me.btnReload.Size = New System.Drawing.Size(136, 33)
        Me.btnReload.TabIndex = 7
        Me.btnReload.Text = "Reload"
        Me.btnReload.UseVisualStyleBackColor = True
        '
        'chkSortBeforeSave
        '
        Me.chkSortBeforeSave.AutoSize = True
        Me.chkSortBeforeSave.Location = New System.Drawing.Point(609, 55)
        Me.chkSortBeforeSave.Name = "chkSortBeforeSave"
        Me.chkSortBeforeSave.Size = New System.Drawing.Size(155, 27)
        Me.chkSortBeforeSave.TabIndex = 8
        Me.chkSortBeforeSave.Text = "Sort before save"
        Me.chkSortBeforeSave.UseVisualStyleBackColor = True
        '
        'btnExportJson
        '
        Me.btnExportJson.Location = New System.Drawing.Point(469, 207)
        Me.btnExportJson.Name = "btnExportJson"
        Me.btnExportJson.Size = New System.Drawing.Size(136, 33)
        Me.btnExportJson.TabIndex = 9
        Me.btnExportJson.Text = "Export to JSON"
        Me.btnExportJson.UseVisualStyleBackColor = True
        '
        'btnOpen
        '
        Me.btnOpen.Location = New System.Drawing.Point(468, 12)
        Me.btnOpen.Name = "btnOpen"
        Me.btnOpen.Size = New System.Drawing.Size(135, 33)
        Me.btnOpen.TabIndex = 10
        Me.btnOpen.Text = "Open"
        Me.btnOpen.UseVisualStyleBackColor = True
        '
        'StatusStrip1
        '
        Me.StatusStrip1.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 611)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(784, 22)
        Me.StatusStrip1.TabIndex = 11
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(0, 16)
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 23.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 633)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.btnOpen)
        Me.Controls.Add(Me.btnExportJson)
        Me.Controls.Add(Me.chkSortBeforeSave)
        Me.Controls.Add(Me.btnReload)
        Me.Controls.Add(Me.btnSearch)
        Me.Controls.Add(Me.txtSearch)
        Me.Controls.Add(Me.btnAddKey)
        Me.Controls.Add(Me.btnAddSection)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.txtValue)
        Me.Controls.Add(Me.treeIni)
        Me.Font = New System.Drawing.Font("Segoe UI", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "INI Editor 0.03"
        Me.contextMenuTree.ResumeLayout(False)
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents treeIni As TreeView
    Friend WithEvents txtValue As TextBox
    Friend WithEvents btnSave As Button
    Friend WithEvents OpenFileDialog1 As OpenFileDialog
    Friend WithEvents SaveFileDialog1 As SaveFileDialog
    Friend WithEvents btnAddSection As Button
    Friend WithEvents btnAddKey As Button
    Friend WithEvents contextMenuTree As ContextMenuStrip
    Friend WithEvents menuDeleteSection As ToolStripMenuItem
    Friend WithEvents menuDeleteKey As ToolStripMenuItem
    Friend WithEvents txtSearch As TextBox
    Friend WithEvents btnSearch As Button
    Friend WithEvents btnReload As Button
    Friend WithEvents chkSortBeforeSave As CheckBox
    Friend WithEvents btnExportJson As Button
    Friend WithEvents btnOpen As Button
    Friend WithEvents StatusStrip1 As StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As ToolStripStatusLabel
End Class
