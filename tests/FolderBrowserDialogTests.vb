' Each test types its answer to the stand-in's prompt: standard input and error go through files.
Public Class FolderBrowserDialogTests
    ''' <summary>
    ''' Native open and dup2 let Answer replace the process's standard input and error descriptors
    ''' with files.
    ''' </summary>
    Private Declare Function open Lib "libc" (ByVal path As String, ByVal flags As Integer, ByVal mode As Integer) As Integer
    Private Declare Function dup2 Lib "libc" (ByVal oldFd As Integer, ByVal newFd As Integer) As Integer
    ''' <summary>
    ''' Each test instance gets a fresh temporary directory that holds its answer and prompt files.
    ''' </summary>
    Private ReadOnly Folder As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())).FullName
    Private ReadOnly AnswerFile As String = IO.Path.Combine(Folder, "answer")
    Private ReadOnly PromptFile As String = IO.Path.Combine(Folder, "prompt")

    ''' <summary>
    ''' Writes the typed answer, points descriptor 0 at it and descriptor 2 at the prompt file, then
    ''' shows the dialog so it reads that answer.
    ''' </summary>
    Private Function Answer(dialog As FolderBrowserDialog, typed As String) As Boolean
        IO.File.WriteAllText(AnswerFile, typed)
        ' Flags 0 opens the answer file read-only.
        dup2(open(AnswerFile, 0, 0), 0)
        ' Mode 644 gives the owner read-write access, and truncation keeps only this call's
        ' prompt.
        dup2(open(PromptFile, &H241, &O644), 2) ' O_WRONLY Or O_CREAT Or O_TRUNC
        Return dialog.ShowDialog()
    End Function

    <Fact>
    Public Sub ChoosesTypedFolderAfterShowingDescription()
        Dim dialog As New FolderBrowserDialog()
        dialog.Description = "Pick one"
        Assert.True(Answer(dialog, Folder & vbLf))
        Assert.Equal(Folder, dialog.SelectedPath)
        Assert.StartsWith("Pick one", IO.File.ReadAllText(PromptFile))
    End Sub

    <Fact>
    Public Sub CancelKeepsSelectedPath()
        Dim dialog As New FolderBrowserDialog()
        dialog.SelectedPath = "before"
        ' An empty line counts as a cancel, so the earlier path stays unchanged.
        Assert.False(Answer(dialog, vbLf))
        Assert.Equal("before", dialog.SelectedPath)
    End Sub

    <Fact>
    Public Sub NewFolderOnlyWithNewFolderButton()
        Dim made As String = IO.Path.Combine(Folder, "made")
        Dim dialog As New FolderBrowserDialog()
        Assert.True(Answer(dialog, made & vbLf))
        Assert.Equal(made, dialog.SelectedPath)
        Assert.True(IO.Directory.Exists(made))

        Dim refused As String = IO.Path.Combine(Folder, "refused")
        ' When the new-folder option is off, a path that does not exist is refused and not
        ' created.
        dialog.ShowNewFolderButton = False
        Assert.False(Answer(dialog, refused & vbLf))
        Assert.False(IO.Directory.Exists(refused))
    End Sub

    <Fact>
    Public Sub FileOnlyWithShowFiles()
        Dim dialog As New FolderBrowserDialog()
        ' AnswerFile is an ordinary file, so it is rejected until ShowFiles is set.
        Assert.False(Answer(dialog, AnswerFile & vbLf))
        dialog.ShowFiles = True
        Assert.True(Answer(dialog, AnswerFile & vbLf))
        Assert.Equal(AnswerFile, dialog.SelectedPath)
    End Sub
End Class
