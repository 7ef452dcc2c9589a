''' <summary>
''' Shows a folder picker with a description, then prints the chosen path or a cancellation message.
''' </summary>
Module Program
    Sub Main()
        Dim dialog As New FolderBrowserDialog()
        dialog.Description = "Choose a folder"
        If dialog.ShowDialog() Then
            Console.WriteLine(dialog.SelectedPath)
        Else
            Console.WriteLine("The dialog was cancelled.")
        End If
    End Sub
End Module
