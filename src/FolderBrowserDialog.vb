Option Strict On
Option Explicit On
Public Class FolderBrowserDialog
'Property Variables:
Private m_SelectedPath As String
Private BrowseInfo As TypeBrowseInfo

Private Enum BifOptions
    ReturnOnlyFileSystemDirectories = &H1 ' Only return file system directories.  If the user selects folders that are not part of the file system, the OK button is grayed.
    HideNetworkResource = &H2 ' Do not show the network folder.
    StatusText = &H4 ' Include a status area in the dialog box.      The callback function can set status text.
    OnlyNetworkResource = &H8 ' Only return network resources.  (New in the OLE2 release)
    ShowEditBox = &H10 ' Show an edit control so that the user can type the name of a folder.
    Validate = &H20 ' The OK button is enabled if user enters a valid name, not just if they select from the list. This style implies the BIF_EDITBOX style. (New in the OLE2 release)
    NewDialogStyle = &H40 ' Use the new user interface, including an edit control, for specifying a location. (New in the OLE2 release.)
    BrowseForComputer = &H1000 ' Only allow the user to select a computer.
    BrowseForPrinter = &H2000 ' Only allow the user to select a printer.
    BrowseIncludeFiles = &H4000 ' Allow files to be selected. Implies the BIF_USENEWUI. Not supported by SHBrowseForFolder.)
End Enum
''' <summary>
''' The "A" aliases take ANSI strings, matching how Declare passes String arguments.
''' </summary>
Private Declare Function SHBrowseForFolder Lib "SHELL32.DLL" Alias "SHBrowseForFolderA" (ByRef lpBrowseInfo As TypeBrowseInfo) As IntPtr
Private Declare Function SHGetPathFromIDList Lib "SHELL32.DLL" Alias "SHGetPathFromIDListA" (ByVal pidl As IntPtr, ByVal pszPath As String) As Integer
Private Declare Sub CoTaskMemFree Lib "OLE32.DLL" (ByVal pv As IntPtr)
'Structures needed for SHBrowseForFolder:
Private Structure TypeBrowseInfo
Dim OwnerHandle As IntPtr
Dim Root As IntPtr
Dim DisplayName As String
Dim Description As String
Dim Flags As BifOptions
Dim lpfn As IntPtr
Dim lParam As String
Dim iImage As Integer
End Structure
'Defines the public property for this class (in this case,
'the full path of a folder that the user specifies)
Public Property SelectedPath() As String
    Get
        'Copy the string to the local variable used
        SelectedPath = m_SelectedPath
    End Get
    Set(ByVal Value As String)
        'Copy the input value into the local
        'variable used to store the value
        m_SelectedPath = Value
    End Set
End Property
Public Property Description() As String
    Get
        'Copy the string to the local variable used
        Description = BrowseInfo.Description
    End Get
    Set(ByVal Value As String)
        'Copy the input value into the local
        'variable used for the Description property
        BrowseInfo.Description = Value
    End Set
End Property

Public Property ShowNewFolderButton() As Boolean
    Get
        ' If newui flag is set, show new folder button
        ShowNewFolderButton = CBool(BrowseInfo.Flags And BifOptions.NewDialogStyle)
    End Get
    Set(ByVal value As Boolean)
        If value Then 'Turn the flag ON by ORing it
            BrowseInfo.Flags = BrowseInfo.Flags Or BifOptions.NewDialogStyle
        Else 'Turn the bit OFF using ANDing
            ' And Not clears only this bit and leaves the other flags unchanged.
            BrowseInfo.Flags = BrowseInfo.Flags And Not BifOptions.NewDialogStyle
        End If
    End Set
End Property



Public WriteOnly Property ShowFiles() As Boolean
    Set(ByVal value As Boolean)
        ' If newui flag is set, show files in the listbox
        'They will show up GRAYED if they are not folders
        If value Then 'Turn the flag ON by ORing it
            BrowseInfo.Flags = BrowseInfo.Flags Or BifOptions.BrowseIncludeFiles
        Else 'Turn the bit OFF using ANDing
            BrowseInfo.Flags = BrowseInfo.Flags And Not BifOptions.BrowseIncludeFiles
        End If
    End Set
End Property

Private Sub SetDefaultFlags()
    '"Turn on" the newui flag by default, because it provides a nicer dialog box
    ' "Turn on" the flag that forces users to select a file system directory
    ' "Turn off" the flag that sends out network resources
    BrowseInfo.Flags = BrowseInfo.Flags Or (BifOptions.NewDialogStyle Or _
      BifOptions.ReturnOnlyFileSystemDirectories Or _
      BifOptions.HideNetworkResource)
    
End Sub
''' <summary>
''' The default flags are set here, before any property can change them.
''' </summary>
Public Sub New()
    MyBase.New()
    SetDefaultFlags()
End Sub
''' <summary>
''' Passing 0 opens the dialog with no owner window.
''' </summary>
Public Function ShowDialog(Optional ByVal hOwnerHandle As Integer = 0) As Boolean
    Dim RetVal As IntPtr
    Dim sBuffer As String
    BrowseInfo.OwnerHandle = New IntPtr(hOwnerHandle)
    RetVal = SHBrowseForFolder(BrowseInfo)
    ' A zero return means the user cancelled. The function then returns False and leaves
    ' SelectedPath unchanged.
    If RetVal <> IntPtr.Zero Then 'Now a User selected a directory
        ' The buffer is filled with null characters and sized well beyond any path the call
        ' can write, so a terminating null always follows the copied path.
        sBuffer = New String(Chr(0), 65536)
        SHGetPathFromIDList(RetVal, sBuffer)
        ' The shell allocates the returned item list. It is freed only after the path has been
        ' copied out of it.
        CoTaskMemFree(RetVal)
        ' Only the text before the first null is kept. Any null padding after the path is
        ' dropped.
        SelectedPath = Strings.Left(sBuffer, InStr(sBuffer, Chr(0)) - 1)
        ShowDialog = True
    End If
    
End Function
End Class
