' Edits a Windows-style INI file in a form. The file is parsed into a nested dictionary of
' sections and keys, and that dictionary is drawn as a two-level tree; every structural edit
' changes the dictionary and then rebuilds the tree from it. Selecting a key node shows its value,
' kept in the node's Tag, in a text box. Save copies that text back and writes the whole
' dictionary out, sorted or in stored order, after making a backup. The isINI flag is set by a
' successful parse or by adding a section or key, and it gates saving, reloading and JSON export;
' a rejected parse clears the path, the data and the tree together.
Imports System.IO
Imports Newtonsoft.Json
Public Class Form1

    ''' <summary>
    ''' Full path of the open file, used by both save routines and by Reload; a rejected parse
    ''' resets it to an empty string.
    ''' </summary>
    Private iniPath As String = ""
    ''' <summary>
    ''' Maps section name to (key name to value). It is the single source for the tree, which
    ''' PopulateTree rebuilds from it after every structural change, and it is also what saving and
    ''' JSON export write out.
    ''' </summary>
    Private iniData As New Dictionary(Of String, Dictionary(Of String, String))
    ''' <summary>
    ''' True once a file parsed or a section or key was added; Save, Reload and Export do nothing
    ''' while it is False.
    ''' </summary>
    Private isINI As Boolean
    ''' <summary>
    ''' The encoding the file was read in. Both save routines write it back in the same one.
    ''' </summary>
    Private iniEncoding As System.Text.Encoding = New System.Text.UTF8Encoding(False)

    ' Load INI file using OpenFileDialog
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Shows the picker at startup; cancelling leaves the form empty with isINI still False.
        Dim openDialog As New OpenFileDialog With {
            .Filter = "INI Files (*.ini)|*.ini"
        }

        If openDialog.ShowDialog() = DialogResult.OK Then
            iniPath = openDialog.FileName
            ToolStripStatusLabel1.Text = iniPath
            LoadIniFile(iniPath)
            ' LoadIniFile clears isINI and the tree when it rejects a file, so the tree is drawn
            ' only after a full parse.
            If isINI = True Then
                PopulateTree()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Parses line by line into iniData. It accepts only comments starting with ';', blank lines,
    ''' [section] headers and key=value lines that follow a header; the first other line rejects the
    ''' whole file.
    ''' </summary>
    Private Sub LoadIniFile(path As String)
        iniPath = path
        iniData.Clear()
        Dim currentSection As String = ""

        ' Set up front so that only the rejection branch below can clear it.
        isINI = True

        ' A file that is not valid UTF-8 is read, and saved, in the ANSI code page.
        iniEncoding = If(File.ReadAllText(path).Contains(ChrW(&HFFFD)),
                         System.Text.Encoding.GetEncoding(Globalization.CultureInfo.CurrentCulture.TextInfo.ANSICodePage),
                         New System.Text.UTF8Encoding(False))
        ' The file is read twice: once to choose the encoding, then line by line in the chosen
        ' one.
        For Each line In File.ReadAllLines(path, iniEncoding)
            Dim trimmed = line.Trim()

            ' Lines are trimmed first, so an indented comment or header is still recognised.
            If trimmed.StartsWith(";") OrElse String.IsNullOrEmpty(trimmed) Then
                ' Ignore comments and empty lines
            ElseIf trimmed.StartsWith("[") AndAlso trimmed.EndsWith("]") Then
                ' Trim strips every leading and trailing bracket, so "[[a]]" also names section
                ' "a". A repeated header reuses the existing dictionary and merges its keys. A
                ' bare "[]" gives an empty name, after which key lines fail the next test and
                ' reject the file.
                currentSection = trimmed.Trim("["c, "]"c)
                If Not iniData.ContainsKey(currentSection) Then
                    iniData(currentSection) = New Dictionary(Of String, String)()
                End If
            ElseIf trimmed.Contains("=") AndAlso Not String.IsNullOrEmpty(currentSection) Then
                ' Splitting into at most two parts keeps any later '=' in the value: "path=a=b"
                ' gives key "path" and value "a=b". A repeated key overwrites the earlier value,
                ' and a line such as "#x=1" becomes key "#x".
                Dim parts = trimmed.Split({"="c}, 2)
                Dim key = parts(0).Trim()
                Dim value = parts(1).Trim()
                iniData(currentSection)(key) = value
            Else
                ' Reached by any non-comment line without '=', or by a key line before the first
                ' header, e.g. "x=1" at the top of the file.
                MsgBox("Not a standard Windowd INI file")
                isINI = False
                iniPath = ""

                iniData.Clear()
                ToolStripStatusLabel1.Text = iniPath
                ' The tree is emptied too, so no node remains for data that was just cleared.
                treeIni.BeginUpdate()
                treeIni.Nodes.Clear()
                treeIni.EndUpdate()
                Exit Sub
            End If
        Next
    End Sub

    ' Populate the TreeView using iniData
    Private Sub PopulateTree()
        ' BeginUpdate and EndUpdate suppress repainting while the whole tree is rebuilt.
        treeIni.BeginUpdate()
        treeIni.Nodes.Clear()

        For Each sectionPair In iniData
            Dim sectionNode As New TreeNode(sectionPair.Key)

            For Each kv In sectionPair.Value
                Dim keyNode As New TreeNode(kv.Key)
                ' The value lives only in Tag. AfterSelect and Search read it from there, and Save
                ' updates it alongside iniData.
                keyNode.Tag = kv.Value
                sectionNode.Nodes.Add(keyNode)
            Next

            treeIni.Nodes.Add(sectionNode)
        Next

        treeIni.EndUpdate()
        ' Every rebuild leaves sections collapsed; callers that want a section open expand it
        ' afterwards.
        treeIni.CollapseAll()

        If treeIni.Nodes.Count > 0 Then
            ' Selecting the first section fires AfterSelect, which clears the value box because a
            ' section is level 0.
            treeIni.SelectedNode = treeIni.Nodes(0)
            treeIni.TopNode = treeIni.Nodes(0)
        End If
    End Sub
    Private Sub treeIni_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles treeIni.AfterSelect
        ' Level 0 is a section and level 1 a key; only keys carry a value in Tag.
        If e.Node.Level = 1 Then
            txtValue.Text = e.Node.Tag.ToString()
        Else
            txtValue.Clear()
        End If
    End Sub

    ' Save changes made in the treeview/textbox
    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        If isINI = False Then Exit Sub

        ' Only a selected key takes the text box value; otherwise the file is written from iniData
        ' as it stands.
        If treeIni.SelectedNode IsNot Nothing AndAlso treeIni.SelectedNode.Level = 1 Then
            Dim keyNode = treeIni.SelectedNode
            Dim sectionName = keyNode.Parent.Text
            Dim keyName = keyNode.Text
            Dim newValue = txtValue.Text

            iniData(sectionName)(keyName) = newValue
            keyNode.Tag = newValue
        End If
        ' Both routines rewrite the file from iniData alone, so comments and blank lines from the
        ' original are not kept.
        If chkSortBeforeSave.Checked = True Then
            SaveIniFileSorted(iniPath)
        Else
            SaveIniFileUnsorted(iniPath)
        End If

    End Sub
    Private Sub SaveIniFileSorted(path As String)
        Try
            ' Backup original file with timestamp
            If File.Exists(path) Then
                ' The timestamp is precise to the second, so each save normally keeps a separate
                ' backup; two saves within the same second overwrite one, as Copy is allowed to.
                Dim timestamp As String = DateTime.Now.ToString("yyyyMMdd_HHmmss")
                Dim backupPath As String = IO.Path.Combine(IO.Path.GetDirectoryName(path), $"{IO.Path.GetFileName(path)}.{timestamp}.bak")
                File.Copy(path, backupPath, True)
            End If

            ' Write out sorted content
            Using writer As New StreamWriter(path, False, iniEncoding)
                ' OrderBy uses the default string comparer, which follows the current culture.
                For Each section In iniData.Keys.OrderBy(Function(k) k)
                    writer.WriteLine($"[{section}]")
                    For Each key In iniData(section).Keys.OrderBy(Function(k) k)
                        writer.WriteLine($"{key}={iniData(section)(key)}")
                    Next
                    writer.WriteLine() ' Add a blank line between sections
                Next
            End Using

            MessageBox.Show("INI file saved with sorted keys and sections.", "Saved", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("Error saving file: " & ex.Message, "Save Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Private Sub SaveIniFileUnsorted(path As String)
        Try
            ' Backup original file
            If File.Exists(path) Then
                ' A single .bak next to the file, replaced on every unsorted save.
                Dim backupPath As String = path & ".bak"
                File.Copy(path, backupPath, True)
            End If

            ' Overwrite file
            Using writer As New StreamWriter(path, False, iniEncoding)
                ' Sections and keys come out in the dictionary's enumeration order.
                For Each section In iniData
                    writer.WriteLine($"[{section.Key}]")
                    For Each kv In section.Value
                        writer.WriteLine($"{kv.Key}={kv.Value}")
                    Next
                    writer.WriteLine() ' add a blank line between sections
                Next
            End Using

            MessageBox.Show("INI file saved with backup.", "Saved", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("Error saving file: " & ex.Message, "Save Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnAddSection_Click(sender As Object, e As EventArgs) Handles btnAddSection.Click
        ' Prompt for new section name
        Dim newSection As String = InputBox("Enter new section name:", "Add Section")

        ' Validate input
        If String.IsNullOrWhiteSpace(newSection) Then
            MessageBox.Show("Section name cannot be empty.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' Check for duplicate section
        If iniData.ContainsKey(newSection) Then
            MessageBox.Show("Section already exists!", "Duplicate", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' Add new section to dictionary and refresh tree
        iniData(newSection) = New Dictionary(Of String, String)()
        ' Rebuilding collapses the tree; the new section appears as a node without children.
        PopulateTree()

        MessageBox.Show($"Section [{newSection}] added successfully!", "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ' Marks the data as savable even when no file was parsed.
        isINI = True
    End Sub
    Private Sub btnAddKey_Click(sender As Object, e As EventArgs) Handles btnAddKey.Click
        ' Ensure something is selected
        If treeIni.SelectedNode Is Nothing OrElse treeIni.SelectedNode.Level <> 0 Then
            MessageBox.Show("Please select a section to add a key to.", "Select Section", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' The section node's text equals its iniData key, since the tree is built from those keys.
        Dim sectionName As String = treeIni.SelectedNode.Text

        ' Prompt for key name
        Dim newKey As String = InputBox("Enter new key name:", "Add Key")
        ' Whitespace-only names are refused; any other name is stored untrimmed.
        If String.IsNullOrWhiteSpace(newKey) Then
            MessageBox.Show("Key name cannot be empty.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        ' Such a key would be read back split at its '=', as a comment or as a section header.
        If newKey.Contains("=") OrElse newKey.Trim().StartsWith(";") OrElse newKey.Trim().StartsWith("[") Then
            MessageBox.Show("Key name cannot contain '=' or start with ';' or '['.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' Check if key already exists
        If iniData(sectionName).ContainsKey(newKey) Then
            MessageBox.Show("This key already exists in the section!", "Duplicate Key", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' Prompt for value
        Dim newValue As String = InputBox($"Enter value for '{newKey}':", "Add Value")

        ' Add key-value to dictionary
        iniData(sectionName)(newKey) = newValue

        ' Refresh the tree to show new item
        PopulateTree()

        ' Select and expand the section that received the new key
        For Each node As TreeNode In treeIni.Nodes
            ' PopulateTree collapsed everything, so the section is found again by its name and
            ' reopened.
            If node.Text = sectionName Then
                treeIni.SelectedNode = node
                node.Expand()
                Exit For
            End If
        Next

        MessageBox.Show($"Added key '{newKey}' with value '{newValue}' to section [{sectionName}].", "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)
        isINI = True
    End Sub

    Private Sub treeIni_MouseDown(sender As Object, e As MouseEventArgs) Handles treeIni.MouseDown
        ' A right-click does not select a tree node by itself, so this selects it first, letting
        ' the context-menu delete handlers act on the clicked node.
        If e.Button = MouseButtons.Right Then
            Dim clickedNode As TreeNode = treeIni.GetNodeAt(e.X, e.Y)
            If clickedNode IsNot Nothing Then
                treeIni.SelectedNode = clickedNode
            End If
        End If
    End Sub
    Private Sub menuDeleteSection_Click(sender As Object, e As EventArgs) Handles menuDeleteSection.Click
        Dim selectedNode As TreeNode = treeIni.SelectedNode

        ' Only a level-0 node is a section; a key node gets the warning below instead.
        If selectedNode IsNot Nothing AndAlso selectedNode.Level = 0 Then
            Dim sectionName As String = selectedNode.Text

            ' Confirm deletion with the user
            Dim result = MessageBox.Show($"Delete entire section [{sectionName}]?",
                                         "Confirm Delete",
                                         MessageBoxButtons.YesNo,
                                         MessageBoxIcon.Warning)

            If result = DialogResult.Yes Then
                ' Removing the section drops all its keys; nothing reaches the file until Save.
                iniData.Remove(sectionName)
                PopulateTree()
            End If
        Else
            MessageBox.Show("Please right-click on a section to delete.",
                            "Delete Error",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Warning)
        End If
    End Sub
    Private Sub menuDeleteKey_Click(sender As Object, e As EventArgs) Handles menuDeleteKey.Click
        Dim selectedNode As TreeNode = treeIni.SelectedNode

        If selectedNode IsNot Nothing AndAlso selectedNode.Level = 1 Then
            Dim keyName As String = selectedNode.Text
            Dim sectionName As String = selectedNode.Parent.Text  ' Get parent section

            ' Confirm deletion with the user
            Dim result = MessageBox.Show($"Delete key '{keyName}' from section [{sectionName}]?",
                                         "Confirm Delete",
                                         MessageBoxButtons.YesNo,
                                         MessageBoxIcon.Warning)

            If result = DialogResult.Yes Then
                ' The key is looked up through the parent's text, which matches the iniData
                ' section key.
                iniData(sectionName).Remove(keyName)
                PopulateTree()
            End If
        Else
            MessageBox.Show("Please right-click on a key to delete.",
                            "Delete Error",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Warning)
        End If
    End Sub

    ''' <summary>
    ''' Finds only the first match, walking sections and then their keys in tree order; section
    ''' names themselves are not searched.
    ''' </summary>
    Private Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click
        Dim searchTerm As String = txtSearch.Text.Trim()
        If String.IsNullOrWhiteSpace(searchTerm) Then
            MessageBox.Show("Please enter a search term.", "Search Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Dim foundNode As TreeNode = Nothing

        For Each sectionNode As TreeNode In treeIni.Nodes
            For Each keyNode As TreeNode In sectionNode.Nodes
                Dim keyText As String = keyNode.Text
                ' Every level-1 node has its value in Tag, set by PopulateTree or by Save.
                Dim valueText As String = keyNode.Tag.ToString()

                ' Match either key name or value
                If keyText.IndexOf(searchTerm, StringComparison.OrdinalIgnoreCase) >= 0 OrElse
                   valueText.IndexOf(searchTerm, StringComparison.OrdinalIgnoreCase) >= 0 Then
                    treeIni.SelectedNode = keyNode
                    sectionNode.Expand() ' Auto-expand matched section
                    foundNode = keyNode
                    Exit For
                End If
            Next
            ' Exit For leaves only the inner loop, so this ends the outer one once a match is set.
            If foundNode IsNot Nothing Then Exit For
        Next

        If foundNode Is Nothing Then
            MessageBox.Show("No matches found.", "Search Result", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub btnReload_Click(sender As Object, e As EventArgs) Handles btnReload.Click
        If isINI = False Then Exit Sub

        ' iniPath is empty after a rejected parse, and the file may have been moved or deleted
        ' since it was opened.
        If String.IsNullOrWhiteSpace(iniPath) OrElse Not IO.File.Exists(iniPath) Then
            MessageBox.Show("No INI file is currently loaded.", "Reload Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Dim result = MessageBox.Show("This will discard any unsaved changes. Continue?", "Confirm Reload", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        If result = DialogResult.No Then Return

        LoadIniFile(iniPath)
        ' LoadIniFile may reject the file as it is on disk now; in that case it has already
        ' cleared the data and the tree.
        If isINI = False Then Exit Sub
        PopulateTree()

        MessageBox.Show("INI file reloaded.", "Reloaded", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub btnExportJson_Click(sender As Object, e As EventArgs) Handles btnExportJson.Click
        If isINI = False Then Exit Sub

        ' A file with only comments or blank lines parses to no sections, leaving nothing to
        ' export.
        If iniData Is Nothing OrElse iniData.Count = 0 Then
            MessageBox.Show("There is no INI data to export.", "Export Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Using sfd As New SaveFileDialog()
            sfd.Filter = "JSON Files (*.json)|*.json"
            sfd.Title = "Export INI to JSON"
            sfd.FileName = "ini_export.json"

            If sfd.ShowDialog() = DialogResult.OK Then
                Try
                    ' Serialize the INI data to indented JSON
                    Dim jsonText As String = JsonConvert.SerializeObject(iniData, Formatting.Indented)
                    ' WriteAllText writes UTF-8 without a byte order mark, whatever iniEncoding
                    ' holds.
                    File.WriteAllText(sfd.FileName, jsonText)

                    MessageBox.Show("Exported to JSON successfully.", "Export Complete", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Catch ex As Exception
                    MessageBox.Show("Error exporting JSON: " & ex.Message, "Export Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If
        End Using
    End Sub


    ''' <summary>
    ''' Follows the same path as loading at startup, so another file can be opened later.
    ''' </summary>
    Private Sub btnOpen_Click(sender As Object, e As EventArgs) Handles btnOpen.Click
        Dim openDialog As New OpenFileDialog With {
            .Filter = "INI Files (*.ini)|*.ini"
        }

        If openDialog.ShowDialog() = DialogResult.OK Then
            iniPath = openDialog.FileName
            ToolStripStatusLabel1.Text = iniPath
            isINI = True
            LoadIniFile(iniPath)
            If isINI = True Then

                PopulateTree()
            End If

        End If
    End Sub
End Class
