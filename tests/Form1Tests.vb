Imports System.IO
Imports NUnit.Framework
Imports INI_Editor

<Assembly: Apartment(Threading.ApartmentState.STA)>

''' <summary>
''' Drives Form1 as the program shows it. A timer that ticks inside each modal loop answers every
''' dialog in turn from Answers: a String is typed into the dialog's text box and accepted, a
''' DialogResult closes it; with no answer left, the dialog is cancelled.
''' </summary>
<TestFixture>
Public Class Form1Tests
    ''' <summary>
    ''' Parses to the tree "app(name,path) colors(Back)". Its lines end in LF only, so a saved file
    ''' can be compared with it byte for byte.
    ''' </summary>
    Private Const Ini As String = "[app]" & vbLf & "name=Demo" & vbLf & "path=C:\Temp" & vbLf & "[colors]" & vbLf & "Back=Blue" & vbLf
    Private form As Form1
    Private folder As String
    ''' <summary>
    ''' The timer takes one item per modal dialog, in the order the dialogs open. The enqueue order
    ''' must therefore match the order of the prompts. A String fills the dialog's text field, and
    ''' any other item is cast to DialogResult.
    ''' </summary>
    Private ReadOnly Answers As New Queue(Of Object)
    ''' <summary>
    ''' Holds one entry per dialog seen: the message box text read from the private msgbox_text
    ''' field, or the dialog's caption when that field is absent. For example, the opening file
    ''' prompt is logged as "Open". Most tests check Messages.Last().
    ''' </summary>
    Private ReadOnly Messages As New List(Of String)
    ''' <summary>
    ''' A dialog still open on a later 20 ms tick is skipped, so it is neither answered nor logged
    ''' twice.
    ''' </summary>
    Private ReadOnly Answered As New HashSet(Of Form)
    ''' <summary>
    ''' A Windows Forms timer fires through the message loop, and a modal dialog's own loop keeps
    ''' pumping it. That lets it answer dialogs while ShowDialog blocks the test thread.
    ''' </summary>
    Private WithEvents DialogTimer As New Timer With {.Interval = 20}

    ''' <summary>
    ''' Each test gets a new random temp folder and empty queues, so no answer or message carries
    ''' over from an earlier test.
    ''' </summary>
    <SetUp> Public Sub CreateFolder()
        folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        Answers.Clear() : Messages.Clear()
    End Sub

    ''' <summary>
    ''' The timer stops first so no tick acts while the form is disposed. The recursive delete also
    ''' removes .bak and .json outputs.
    ''' </summary>
    <TearDown> Public Sub CloseForm()
        DialogTimer.Stop()
        If form IsNot Nothing Then form.Dispose()
        Directory.Delete(folder, True)
    End Sub

    Private Sub DialogTimer_Tick(sender As Object, e As EventArgs) Handles DialogTimer.Tick
        ' ToList takes a snapshot, because answering a dialog closes it and would change OpenForms
        ' while it is being enumerated.
        For Each dialog In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal).ToList()
            If Not Answered.Add(dialog) Then Continue For
            Dim message = dialog.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            Messages.Add(If(message Is Nothing, dialog.Text, CStr(message.GetValue(dialog))))
            ' With the queue empty, an unexpected dialog is cancelled, so it closes instead of
            ' blocking the test.
            Dim answer = If(Answers.Count > 0, Answers.Dequeue(), DialogResult.Cancel)
            If TypeOf answer Is String Then
                Dim controls = dialog.Controls.Cast(Of Control)
                ' Only the dialog's direct child controls are searched. The string goes into the
                ' first TextBox, or the first ComboBox that accepts typing.
                controls.First(Function(c) TypeOf c Is TextBox OrElse (TypeOf c Is ComboBox AndAlso CType(c, ComboBox).DropDownStyle = ComboBoxStyle.DropDown)).Text = CStr(answer)
                ' Accepts the input by clicking the first button labelled OK, Open or Save. First
                ' throws if there is no such button.
                controls.OfType(Of Button).First(Function(b) {"OK", "Open", "Save"}.Contains(b.Text)).PerformClick()
            Else
                ' Setting DialogResult on a modal form closes it with that result.
                dialog.DialogResult = CType(answer, DialogResult)
            End If
        Next
    End Sub

    ''' <summary>Writes app.ini, then shows the form and answers its prompt with that file, or else with the answer given.</summary>
    Private Function Start(content As String, Optional answer As Object = Nothing) As String
        ' The file is always named app.ini, and the backup-name pattern in the sorted-save test
        ' depends on that.
        Dim file = Path.Combine(folder, "app.ini")
        IO.File.WriteAllText(file, content)
        ' With no answer given, the file's own path is queued, so the form's opening prompt loads
        ' app.ini. Start(Ini, DialogResult.Cancel) dismisses the prompt instead.
        Answers.Enqueue(If(answer, file))
        ' The timer starts before the form exists, because the prompt appears during Show; after
        ' Start, Messages already holds "Open".
        DialogTimer.Start()
        form = New Form1()
        form.Show()
        Return file
    End Function

    ''' <summary>Clicks a button or menu item, with the dialogs it opens answered in turn.</summary>
    Private Sub Click(item As Object, ParamArray dialogAnswers As Object())
        ' Answers are queued before the click, because PerformClick returns only after every
        ' dialog it opened has closed.
        For Each answer In dialogAnswers : Answers.Enqueue(answer) : Next
        ' Item is typed as Object, so this call binds late and works for both a Button and a
        ' ToolStripMenuItem.
        item.PerformClick()
    End Sub

    ''' <summary>
    ''' Renders the top two tree levels. A section with no keys shows as "extra()".
    ''' </summary>
    Private Function Tree() As String
        Return String.Join(" ", form.treeIni.Nodes.Cast(Of TreeNode).Select(
            Function(s) s.Text & "(" & String.Join(",", s.Nodes.Cast(Of TreeNode).Select(Function(k) k.Text)) & ")"))
    End Function

    ''' <summary>
    ''' A key of -1 returns the section node itself, so Node(1) is colors and Node(1, 0) is its Back
    ''' key.
    ''' </summary>
    Private Function Node(section As Integer, Optional key As Integer = -1) As TreeNode
        Dim sectionNode = form.treeIni.Nodes(section)
        Return If(key < 0, sectionNode, sectionNode.Nodes(key))
    End Function

    ''' <summary>
    ''' A blank line shows as "||", and a trailing "|" means the file ends with an empty line.
    ''' </summary>
    Private Function Lines(file As String) As String
        Return String.Join("|", IO.File.ReadAllLines(file))
    End Function

    ' --- one test a job ---

    <Test> Public Sub Start_CancelledPromptLeavesEmptyEditorWhereSaveReloadAndExportDoNothing()
        Start(Ini, DialogResult.Cancel)
        Assert.That(Messages, [Is].EqualTo({"Open"}))
        Assert.That(form.Visible And form.treeIni.Nodes.Count = 0)
        ' No answers are queued here, so any dialog would be cancelled and logged. A message count
        ' still at 1 and a single file in the folder show that nothing was opened or written.
        Click(form.btnSave) : Click(form.btnReload) : Click(form.btnExportJson)
        Assert.That(Messages.Count, [Is].EqualTo(1))
        Assert.That(Directory.GetFiles(folder).Length, [Is].EqualTo(1))
    End Sub

    <Test> Public Sub Open_FillsTreeAndStatusFromPromptAndOpenButton()
        Dim file = Start(Ini)
        Assert.That(Tree(), [Is].EqualTo("app(name,path) colors(Back)"))
        Assert.That(form.ToolStripStatusLabel1.Text, [Is].EqualTo(file))
        Dim other = Path.Combine(folder, "other.ini")
        IO.File.WriteAllText(other, "[x]" & vbLf & "y=1")
        Click(form.btnOpen, other)
        Assert.That(Tree(), [Is].EqualTo("x(y)"))
        Assert.That(form.ToolStripStatusLabel1.Text, [Is].EqualTo(other))
    End Sub

    <Test> Public Sub View_KeyShowsValueAndSectionClearsIt()
        Start(Ini)
        form.treeIni.SelectedNode = Node(0, 1)
        Assert.That(form.txtValue.Text, [Is].EqualTo("C:\Temp"))
        form.treeIni.SelectedNode = Node(1)
        Assert.That(form.txtValue.Text, [Is].Empty)
    End Sub

    <Test> Public Sub Save_WritesEditedValueInFileOrderWithBak()
        Dim file = Start(Ini)
        form.treeIni.SelectedNode = Node(0, 0)
        form.txtValue.Text = "Edited"
        ' OK closes the single message box that Save shows. The expected text shows a blank line
        ' after each section, and the .bak file holds the original bytes unchanged.
        Click(form.btnSave, DialogResult.OK)
        Assert.That(Lines(file), [Is].EqualTo("[app]|name=Edited|path=C:\Temp||[colors]|Back=Blue|"))
        Assert.That(IO.File.ReadAllText(file & ".bak"), [Is].EqualTo(Ini))
    End Sub

    <Test> Public Sub Save_KeepsAnAnsiFileInItsEncoding()
        Dim file = Start(Ini)
        ' In code page 1252, "é" is a single byte, so the test passes only if the form reads it
        ' and writes it back in that encoding. The saved lines end with Environment.NewLine.
        Dim ansi = Text.Encoding.GetEncoding(1252)
        ' The form loaded the earlier content, so the new bytes must be reopened through btnOpen.
        IO.File.WriteAllBytes(file, ansi.GetBytes("[app]" & vbLf & "name=Café" & vbLf))
        Click(form.btnOpen, file)
        form.treeIni.SelectedNode = Node(0, 0)
        Assert.That(form.txtValue.Text, [Is].EqualTo("Café"))
        Click(form.btnSave, DialogResult.OK)
        Assert.That(IO.File.ReadAllText(file, ansi), Does.StartWith("[app]" & Environment.NewLine & "name=Café" & Environment.NewLine))
    End Sub

    <Test> Public Sub SortedSave_WritesSortedWithTimestampedBackup()
        Dim file = Start("[b]" & vbLf & "z=1" & vbLf & "a=2" & vbLf & "[a]" & vbLf & "k=v")
        form.chkSortBeforeSave.Checked = True
        Click(form.btnSave, DialogResult.OK)
        Assert.That(Lines(file), [Is].EqualTo("[a]|k=v||[b]|a=2|z=1|"))
        ' Single requires exactly one backup, named with eight digits, an underscore and six
        ' digits.
        Dim backup = Directory.GetFiles(folder, "app.ini.*.bak").Single()
        Assert.That(Path.GetFileName(backup), Does.Match("^app\.ini\.\d{8}_\d{6}\.bak$"))
        ' The backup keeps the original unsorted order and the missing final newline.
        Assert.That(Lines(backup), [Is].EqualTo("[b]|z=1|a=2|[a]|k=v"))
    End Sub

    <Test> Public Sub AddSection_AppearsInTreeAndIsSaved()
        Dim file = Start(Ini)
        ' "extra" fills the name prompt, then OK closes the message that follows.
        Click(form.btnAddSection, "extra", DialogResult.OK)
        Assert.That(Tree(), [Is].EqualTo("app(name,path) colors(Back) extra()"))
        Click(form.btnSave, DialogResult.OK)
        Assert.That(Lines(file), Does.EndWith("|[extra]|"))
    End Sub

    <Test> Public Sub AddKey_AddsToSelectedSectionAndExpandsIt()
        Start(Ini)
        form.treeIni.SelectedNode = Node(1)
        ' Two prompts take the key name and then the value. Afterwards the colors section stays
        ' selected and is expanded.
        Click(form.btnAddKey, "Fore", "Red", DialogResult.OK)
        Assert.That(Tree(), [Is].EqualTo("app(name,path) colors(Back,Fore)"))
        Assert.That(Node(1).IsExpanded And form.treeIni.SelectedNode Is Node(1))
        form.treeIni.SelectedNode = Node(1, 1)
        Assert.That(form.txtValue.Text, [Is].EqualTo("Red"))
    End Sub

    <Test> Public Sub DeleteSection_RightClickAndYesRemovesItFromTreeAndSave()
        Dim file = Start(Ini)
        Dim target = Node(1).Bounds
        Dim raiseMouseDown = GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        ' OnMouseDown is protected, so it is invoked by reflection to send a right-click 2 pixels
        ' inside the colors node. The delete-section menu item then acts on that node.
        raiseMouseDown.Invoke(form.treeIni, {New MouseEventArgs(MouseButtons.Right, 1, target.X + 2, target.Y + 2, 0)})
        Click(form.menuDeleteSection, DialogResult.Yes)
        Assert.That(Tree(), [Is].EqualTo("app(name,path)"))
        Click(form.btnSave, DialogResult.OK)
        Assert.That(Lines(file), [Is].EqualTo("[app]|name=Demo|path=C:\Temp|"))
    End Sub

    <Test> Public Sub DeleteKey_YesRemovesKeyAndKeepsSection()
        Start(Ini)
        form.treeIni.SelectedNode = Node(1, 0)
        Click(form.menuDeleteKey, DialogResult.Yes)
        Assert.That(Tree(), [Is].EqualTo("app(name,path) colors()"))
    End Sub

    <Test> Public Sub Search_SelectsFirstKeyOrValueMatchInAnyCase()
        Start(Ini)
        ' The padded, upper-case term still matches the value "Blue". This shows the term is
        ' trimmed and compared without regard to case.
        form.txtSearch.Text = " BLUE "
        Click(form.btnSearch)
        Assert.That(form.treeIni.SelectedNode Is Node(1, 0) And Node(1).IsExpanded)
        Assert.That(form.txtValue.Text, [Is].EqualTo("Blue"))
    End Sub

    <Test> Public Sub Reload_YesDropsUnsavedChanges()
        Start(Ini)
        Click(form.btnAddSection, "extra", DialogResult.OK)
        ' Yes confirms discarding the unsaved section, and OK closes the message that follows.
        Click(form.btnReload, DialogResult.Yes, DialogResult.OK)
        Assert.That(Tree(), [Is].EqualTo("app(name,path) colors(Back)"))
    End Sub

    <Test> Public Sub ExportJson_WritesIndentedSectionsAndKeys()
        Start(Ini)
        Dim json = Path.Combine(folder, "out.json")
        ' The path answers the export save dialog, and OK closes the confirmation.
        Click(form.btnExportJson, json, DialogResult.OK)
        ' Removing CR makes the check ignore the line-ending style. The backslash in C:\Temp must
        ' appear escaped as \\.
        Assert.That(IO.File.ReadAllText(json).Replace(vbCr, ""), [Is].EqualTo(
            "{|  ""app"": {|    ""name"": ""Demo"",|    ""path"": ""C:\\Temp""|  },|  ""colors"": {|    ""Back"": ""Blue""|  }|}".Replace("|", vbLf)))
    End Sub

    ' --- the rules and error paths the jobs rest on ---

    <Test> Public Sub Parser_SkipsCommentsSplitsOnFirstEqualsMergesSectionsAndKeepsLastValue()
        ' The comment and blank lines are skipped, and "path=a=b" splits at its first "=". The
        ' second [a] merges into the first, so k=2 replaces k=1 in k's original place, and the
        ' empty [b] section stays after it.
        Dim file = Start("; note" & vbLf & vbLf & "[a]" & vbLf & "path=a=b" & vbLf & "k=1" & vbLf & "[b]" & vbLf & "[a]" & vbLf & "k=2")
        Click(form.btnSave, DialogResult.OK)
        Assert.That(Lines(file), [Is].EqualTo("[a]|path=a=b|k=2||[b]|"))
    End Sub

    ''' <summary>
    ''' Two malformed cases: a line without "=" inside a section, and a key that comes before any
    ''' section.
    ''' </summary>
    <TestCase("[a]" & vbLf & "no equals sign")>
    <TestCase("k=v" & vbLf & "[a]")>
    Public Sub Parser_RejectsNonIniAndClearsTreePathAndStatus(content As String)
        Start(Ini)
        Dim bad = Path.Combine(folder, "bad.ini")
        IO.File.WriteAllText(bad, content)
        Click(form.btnOpen, bad, DialogResult.OK)
        Assert.That(Messages.Last(), [Is].EqualTo("Not a standard Windowd INI file"))
        Assert.That(Tree() & form.ToolStripStatusLabel1.Text, [Is].Empty)
        ' A later Save repeats the same error, so the rejected state persists after the message
        ' box closes.
        Click(form.btnSave)
        Assert.That(Messages.Last(), [Is].EqualTo("Not a standard Windowd INI file"))
    End Sub

    <Test> Public Sub AddSectionAndKey_RefuseEmptyAndDuplicateNames()
        Start(Ini)
        ' A name made only of spaces counts as empty. After each refusal the tree is unchanged.
        Click(form.btnAddSection, " ", DialogResult.OK)
        Assert.That(Messages.Last(), [Is].EqualTo("Section name cannot be empty."))
        Click(form.btnAddSection, "app", DialogResult.OK)
        Assert.That(Messages.Last(), [Is].EqualTo("Section already exists!"))
        form.treeIni.SelectedNode = Node(0)
        Click(form.btnAddKey, "", DialogResult.OK)
        Assert.That(Messages.Last(), [Is].EqualTo("Key name cannot be empty."))
        Click(form.btnAddKey, "name", DialogResult.OK)
        Assert.That(Messages.Last(), [Is].EqualTo("This key already exists in the section!"))
        Assert.That(Tree(), [Is].EqualTo("app(name,path) colors(Back)"))
    End Sub

    <Test> Public Sub AddKeyAndDeletes_RefuseTheWrongKindOfNode()
        Start(Ini)
        form.treeIni.SelectedNode = Node(0, 0)
        Click(form.btnAddKey, DialogResult.OK)
        Assert.That(Messages.Last(), [Is].EqualTo("Please select a section to add a key to."))
        ' Each command refuses a node of the wrong kind with a message and removes nothing.
        Click(form.menuDeleteSection, DialogResult.OK)
        Assert.That(Messages.Last(), [Is].EqualTo("Please right-click on a section to delete."))
        form.treeIni.SelectedNode = Node(0)
        Click(form.menuDeleteKey, DialogResult.OK)
        Assert.That(Messages.Last(), [Is].EqualTo("Please right-click on a key to delete."))
        Assert.That(Tree(), [Is].EqualTo("app(name,path) colors(Back)"))
    End Sub

    <Test> Public Sub Search_EmptyTermAndNoMatchAreReported()
        Start(Ini)
        form.txtSearch.Text = "  "
        ' A term made only of spaces counts as missing.
        Click(form.btnSearch, DialogResult.OK)
        Assert.That(Messages.Last(), [Is].EqualTo("Please enter a search term."))
        form.txtSearch.Text = "missing"
        Click(form.btnSearch, DialogResult.OK)
        Assert.That(Messages.Last(), [Is].EqualTo("No matches found."))
    End Sub

    <Test> Public Sub Reload_OfDeletedFileIsRefused()
        Dim file = Start(Ini)
        ' The path is still recorded, but once the file is gone Reload reports that nothing is
        ' loaded.
        IO.File.Delete(file)
        Click(form.btnReload, DialogResult.OK)
        Assert.That(Messages.Last(), [Is].EqualTo("No INI file is currently loaded."))
    End Sub

    <Test> Public Sub ExportJson_WithNoDataIsRefused()
        ' A file holding only a comment loads with no sections, leaving nothing to export.
        Start("; only a comment")
        Click(form.btnExportJson, DialogResult.OK)
        Assert.That(Messages.Last(), [Is].EqualTo("There is no INI data to export."))
    End Sub

    <Test> Public Sub Save_WithNoFileLoadedShowsError()
        ' Without a loaded path, the added section exists only in memory, and Save reports an
        ' error.
        Start(Ini, DialogResult.Cancel)
        Click(form.btnAddSection, "new", DialogResult.OK)
        Click(form.btnSave, DialogResult.OK)
        Assert.That(Messages.Last(), Does.StartWith("Error saving file"))
    End Sub
End Class
