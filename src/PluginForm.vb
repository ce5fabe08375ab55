' Shows a file picker that previews G-code toolpaths in OpenGL and then hands the chosen file to
' the host to load. UpdateFiles rebuilds the browsing state (sFolder, bSelectDrive, cDrives,
' cFolders, cFiles), and list rows map back to those collections by index. A selection change arms
' tmrViewTimer, whose tick previews through DoPreview or clears through ClearPreview, while Enter,
' double-click or Open goes through DoFileOpen. A GCode.GCodeLoader made in QuickViewShown fills
' cView and calls LoadFinished, which resets the view, detects lathe mode and enables painting
' again. Closing runs twice: the first FormClosing is cancelled and Closeform waits on another
' thread for PluginMain's loop before closing again with MustClose set, when settings go to the
' registry.
Imports OpenTK
Imports OpenTK.Graphics.OpenGL
Imports OpenTK.Graphics
Imports System.Drawing
Imports System.Threading

Partial Class PluginForm
    ''' <summary>
    ''' Registry key under the current user that holds every setting this form reads and writes:
    ''' CurrentDir, LastOpenedFile, UserRotateX, UserRotateY and SelectOnOpen.
    ''' </summary>
    Private sBase As String = "HKEY_CURRENT_USER\Software\DASH\UCCNC_QuickView"
    '' File structure
    Public Delegate Sub dsDoPreview(ByVal sFileName As String)
    ''' <summary>
    ''' The three delegates are the only links from the selector to the preview and open code:
    ''' tmrViewTimer_Tick invokes DoPreview or ClearPreview, and ItemSelected invokes DoFileOpen,
    ''' each after checking it is not Nothing.
    ''' </summary>
    Public Delegate Sub dsClearPreview()
    Public Delegate Sub dsDoFileOpen(ByVal sFileName As String)
    Private DoPreview As New dsDoPreview(AddressOf DoLoadFile)
    Private ClearPreview As New dsClearPreview(AddressOf DoClearFile)
    Private DoFileOpen As New dsDoFileOpen(AddressOf DoOpenAndQuit)
    ''' <summary>
    ''' Folder currently listed. The row-to-index arithmetic treats a value ending in the directory
    ''' separator as a root, which has no "[..]" row, so that trailing character matters wherever
    ''' sFolder is assigned.
    ''' </summary>
    Private sFolder As String = ""
    ''' <summary>
    ''' True while the list shows drives rather than folder contents; list rows then line up one to
    ''' one with cDrives.
    ''' </summary>
    Private bSelectDrive As Boolean = False
    ''' <summary>
    ''' Last index seen by lbFileSelect_SelectedIndexChanged, so repeated events for the same row do
    ''' not restart the preview timer.
    ''' </summary>
    Private iLastSelectedIndex As Integer = 0
    ''' <summary>
    ''' Full path of the file opened last time. UpdateFiles selects its row on the first listing
    ''' that contains it and then empties it, so later listings do not jump back to it.
    ''' </summary>
    Private LastFile As String = ""
    ''' <summary>
    ''' Snapshot behind the drive rows, refreshed each time drive mode is listed.
    ''' </summary>
    Private cDrives As System.Collections.ObjectModel.ReadOnlyCollection(Of System.IO.DriveInfo)
    ''' <summary>
    ''' Subfolders of sFolder with reparse points removed, in the same order as the folder rows, so
    ''' row positions can index it directly.
    ''' </summary>
    Private cFolders As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
    ''' <summary>
    ''' Files of sFolder matching the type filter; their rows follow the optional "[..]" row and all
    ''' folder rows.
    ''' </summary>
    Private cFiles As System.Collections.ObjectModel.ReadOnlyCollection(Of String)

    ''' <summary>
    ''' Elements of type GCode.ViewElement filled by the loader. CalculateView and the paint code
    ''' walk it in order, and AutoLatheModeCheck rewrites its coordinates in place.
    ''' </summary>
    Private cView As New Collection
    ''' <summary>
    ''' Copy of host variables 0 to UC.GetMaxVar inclusive, handed to the loader as its starting
    ''' memory.
    ''' </summary>
    Private UCMemory() As Double

    ''' <summary>
    ''' Committed view rotation in whole degrees; a live mouse drag is added on top while painting
    ''' and folded in on mouse up.
    ''' </summary>
    Private RotateX As Integer = 0
    Private RotateY As Integer = 0
    ''' <summary>
    ''' Zoom in percent; the wheel keeps it between 10 and 1000, and 100 shows the fitted area
    ''' unchanged.
    ''' </summary>
    Private ZoomPercent As Integer = 100
    ''' <summary>
    ''' Rotation stored as user view 3, loaded from and saved to the registry.
    ''' </summary>
    Private UserRotX As Integer = 0
    Private UserRotY As Integer = 0
    ''' <summary>
    ''' Which view a finished load starts in: 1 top view, 2 ISO view, 3 user view.
    ''' </summary>
    Private SelectOnOpen As Integer = 1

    ''' <summary>
    ''' Cleared on resize, load and clear so the next paint calls CalculateView before drawing.
    ''' </summary>
    Private IsViewCalculated As Boolean = False
    ''' <summary>
    ''' 2D bounds of the path, widened in CalculateView to match the control's aspect ratio; paint
    ''' uses its edges as the orthographic extents.
    ''' </summary>
    Private r2dArea As New Rectangle2D
    ''' <summary>
    ''' 3D bounds of the path; when valid, the container box and the axis lines are drawn.
    ''' </summary>
    Private r3dArea As New Rectangle3D
    ''' <summary>
    ''' Center of r2dArea (and of r3dArea in Z) subtracted from every vertex, so the fitted area is
    ''' centred on the origin and zoom and rotation pivot around its middle.
    ''' </summary>
    Private p3dViewOffset As New Point3D(0, 0, 0)
    ''' <summary>
    ''' r3dArea shifted by p3dViewOffset, drawn as the dashed box around the path.
    ''' </summary>
    Private r3dContainer As New Rectangle3D
    ''' <summary>
    ''' r3dContainer enlarged to include the program origin, so the axis lines drawn from that
    ''' origin reach past the path on both sides.
    ''' </summary>
    Private r3dNullContainer As New Rectangle3D
    ''' <summary>
    ''' Colours for rapid, feed and arc moves, swapped for the L set below while an element reports
    ''' Laser.
    ''' </summary>
    Private cColor00, cColor01, cColor02 As Color
    Private cColor00L, cColor01L, cColor02L As Color
    ''' <summary>
    ''' Colours for the other motion codes the paint code recognises, plus cColorTr for the traced
    ''' line range.
    ''' </summary>
    Private cColor31, cColor33, cColor3301, cColor52, cColor76, cColor83, cColorTr As Color
    ''' <summary>
    ''' Enables the axis lines and dashed box; SetLatheMode turns it off in lathe mode.
    ''' </summary>
    Public NeedContainer As Boolean = True
    Public LatheMode As Boolean = False
    Private MouseControl As TMoveMouse
    Private ViewControl As TModifyView
    ''' <summary>
    ''' Line-number range drawn in cColorTr, compared with ViewElement.LineNo. While both bounds are
    ''' 0 only elements with LineNo 0 fall in it.
    ''' </summary>
    Public TraceStart As Integer = 0
    Public TraceEnd As Integer = 0
    ''' <summary>
    ''' Line-number range drawn as an orange stippled preview; the traced range is checked first and
    ''' wins where both match.
    ''' </summary>
    Public TracePreStart As Integer = 0
    Public TracePreEnd As Integer = 0
    ''' <summary>
    ''' Warning and error texts built on the first click of their buttons and emptied by DoLoadFile,
    ''' so each load rebuilds them once.
    ''' </summary>
    Private sWarning As String = ""
    Private sError As String = ""

    ''' <summary>
    ''' State of one mouse drag: Move for left-button panning, Rotate for right-button rotation.
    ''' Button blocks a second button, and Delta holds the live offset, in model units for panning
    ''' and in degrees for rotation.
    ''' </summary>
    Private Structure TMoveMouse
        Dim Button As MouseButtons
        Dim StartX As Double
        Dim StartY As Double
        Dim DeltaX As Double
        Dim DeltaY As Double
        Dim Move As Boolean
        Dim Rotate As Boolean
    End Structure

    ''' <summary>
    ''' Committed pan in model units plus DeltaRatio, the model units per pixel used to turn mouse
    ''' movement into pan.
    ''' </summary>
    Private Structure TModifyView
        Dim DeltaX As Double
        Dim DeltaY As Double
        Dim DeltaRatio As Double
    End Structure

    ''' <summary>
    ''' Parser behind the preview, created in QuickViewShown; DoLoadFile, DoClearFile and the
    ''' closing code abort and reset it.
    ''' </summary>
    Friend Code As GCode.GCodeLoader

    ''' <summary>
    ''' Machine position minus work position per axis, read once on load. ShowWorkArea adds it to
    ''' the program's bounds to compare them with the soft-limit fields.
    ''' </summary>
    Private FixturePosXYZ As Point3D
    Private FixturePosABC As Point3D

    Private UC As Plugininterface.Entry
    Private PluginMain As UCCNCplugin

    ''' <summary>
    ''' Tells FormClosing whether Closeform has already finished its work, so the second close runs
    ''' the save and cleanup branch.
    ''' </summary>
    Dim MustClose As Boolean = False

    ''' <summary>
    ''' Scale applied once by ResizeForm; stays 1 on screens too short for a larger form.
    ''' </summary>
    Friend ResizeMultiplier As Double = 1
    Friend UltraLarge As Boolean = False
    Private Resized As Boolean = False

    ''' <summary>
    '''     New: Initializes a new form.
    ''' </summary>
    Public Sub New(ByVal CallerPluginMain As UCCNCplugin)
        UC = CallerPluginMain.UC
        PluginMain = CallerPluginMain
        ' sStatus gathers a timestamped trace of each form phase; double-clicking tbStatusBox
        ' shows the whole text.
        PluginMain.sStatus = PluginMain.sStatus + System.DateTime.Now.ToString + " Form New start" & vbCrLf

        InitializeComponent()

        PluginMain.sStatus = PluginMain.sStatus + System.DateTime.Now.ToString + " Form New end" & vbCrLf
    End Sub

    ''' <summary>
    '''     Load: After initializing the form.
    ''' </summary>
    Private Sub PluginForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim iHeight As Integer
        ' Turns off, for the whole process, the WinForms check that throws when a control is
        ' touched from another thread; Closeform calls Me.Close from its own thread.
        System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False
        PluginMain.sStatus = PluginMain.sStatus + System.DateTime.Now.ToString + " Form Load start" & vbCrLf

        ' Jogging stays disabled while the form is open and is enabled again only in the second
        ' FormClosing pass.
        UC.Disablejog(True)

        UltraLarge = False

        'Resize window
        If (Not Resized) Then
            ' Scaling depends on the screen under the host's main window. For a 600-pixel form on
            ' a 1080-pixel screen, 900 <= 1080 gives 1.5; on a 800-pixel screen only 750 <= 800
            ' holds, giving 1.25. UltraLarge has just been set False, so the larger choices are
            ' not taken here.
            iHeight = GetCurrentScreenBounds.Height
            If (Me.Height * 1.5 <= iHeight) Then
                ResizeMultiplier = IIf(UltraLarge, 2.0, 1.5)
            ElseIf (Me.Height * 1.25 <= iHeight) Then
                ResizeMultiplier = IIf(UltraLarge, 1.5, 1.25)
            End If

            If (ResizeMultiplier > 1) Then
                Me.ResizeForm(Me, ResizeMultiplier)
            End If
            ' Set even when no scaling took place, so controls are scaled at most once per form.
            Resized = True
        End If

        'Load files
        Me.SelectorLoad()

        'Load quickview
        Me.QuickViewLoad()
        PluginMain.sStatus = PluginMain.sStatus + System.DateTime.Now.ToString + " Form Load end" & vbCrLf
    End Sub

    ''' <summary>
    ''' Shown: After the form is first visible
    ''' </summary>
    Private Sub PluginForm_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        PluginMain.sStatus = PluginMain.sStatus + System.DateTime.Now.ToString + " Form Shown start" & vbCrLf

        'Init quickview
        Me.QuickViewShown()

        PluginMain.sStatus = PluginMain.sStatus + System.DateTime.Now.ToString + " Form Shown end" & vbCrLf
    End Sub

    ''' <summary>
    ''' Closing: Before the form will be closed.
    ''' </summary>
    Private Sub PluginForm_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Dim tThread As Threading.Thread
        ' First pass: the close is cancelled and handed to Closeform, which waits for the plugin
        ' loop to stop without blocking the UI thread.
        If Not (MustClose) Then
            'If form not closed already
            PluginMain.sStatus = PluginMain.sStatus + System.DateTime.Now.ToString + " FormClosing 1 start" & vbCrLf
            e.Cancel = True
            tThread = New Threading.Thread(AddressOf Closeform)
            ' The new thread gets the UI thread's culture so any formatting it does matches the
            ' form.
            tThread.CurrentCulture = System.Threading.Thread.CurrentThread.CurrentCulture
            tThread.Start()
            PluginMain.sStatus = PluginMain.sStatus + System.DateTime.Now.ToString + " FormClosing 1 end" & vbCrLf
        Else
            'Form is about to close
            PluginMain.sStatus = PluginMain.sStatus + System.DateTime.Now.ToString + " FormClosing 2 start" & vbCrLf

            'Stop quickview
            Me.SelectorClosing()
            ' SelectorClosing runs first, stopping the preview timer so no new preview can start
            ' after QuickViewClosing aborts the loader.
            Me.QuickViewClosing()

            'Allow jog
            UC.Disablejog(False)
            PluginMain.sStatus = PluginMain.sStatus + System.DateTime.Now.ToString + " FormClosing 2 end" & vbCrLf
        End If
    End Sub

    ''' <summary>
    ''' Runs on a background thread started by the first FormClosing. It sets LoopStop and polls
    ''' LoopWorking every 10 ms with no time limit, so the form closes only once that flag reads
    ''' False.
    ''' </summary>
    Public Sub Closeform()
        'End thread, stop quickview, close
        PluginMain.sStatus = PluginMain.sStatus + System.DateTime.Now.ToString + " Closeform start" & vbCrLf
        PluginMain.LoopStop = True
        While PluginMain.LoopWorking
            Thread.Sleep(10)
        End While
        ' Disabling the GL controls makes any paint during the close take the early black-frame
        ' branch.
        Me.QuickViewClose()

        ' Must be set before Close so the FormClosing this triggers takes the save branch instead
        ' of cancelling again.
        MustClose = True
        Me.Close()
        PluginMain.sStatus = PluginMain.sStatus + System.DateTime.Now.ToString + " Closeform end" & vbCrLf
    End Sub

    ''' <summary>
    '''     Load the file selector.
    ''' </summary>
    Private Sub SelectorLoad()
        ' GetValue returns the default when the value is missing and Nothing when the key itself
        ' is missing; Directory.Exists is False for Nothing, so both cases fall back to the
        ' current directory.
        sFolder = My.Computer.Registry.GetValue(sBase, "CurrentDir", My.Computer.FileSystem.CurrentDirectory)
        Try
            If Not (System.IO.Directory.Exists(sFolder)) Then
                sFolder = System.IO.Directory.GetCurrentDirectory
            End If
        Catch ex As Exception
            sFolder = System.IO.Directory.GetCurrentDirectory
        End Try

        ' If this changes the index, cbFileTypes_SelectedIndexChanged lists the folder once before
        ' LastFile is read; the UpdateFiles below then lists it again with LastFile known so its
        ' row is selected.
        cbFileTypes.SelectedIndex = 0
        LastFile = My.Computer.Registry.GetValue(sBase, "LastOpenedFile", "")
        UpdateFiles()
    End Sub

    ''' <summary>
    '''     Save file selector properties on close.
    ''' </summary>
    Private Sub SelectorClosing()
        ' The timer is stopped so a pending preview cannot fire into a form that is closing.
        tmrViewTimer.Stop()
        tmrViewTimer.Enabled = False
        ' Only the folder is saved; drive mode is not, so the next open lists the last folder
        ' shown.
        My.Computer.Registry.SetValue(sBase, "CurrentDir", sFolder)
    End Sub

    ''' <summary>
    '''     Update the file selector listbox.
    ''' </summary>
    Private Sub UpdateFiles()
        ' Rebuilds lbFileSelect. In drive mode it has one row per drive; otherwise an optional
        ' "[..]" row, then folder rows in cFolders order, then file rows in cFiles order.
        ' ItemSelected and tmrViewTimer_Tick rely on that order.
        Dim sTmp As String
        Dim cDriveInfo As System.IO.DriveInfo
        Dim fiFile As System.IO.FileInfo
        Dim iLen As Integer
        Dim iCount As Integer
        Dim lList As New List(Of String)
        Dim jCount As Integer

        If (bSelectDrive) Then
            ' Drive rows are padded or cut to 40 characters; ItemSelected parses the label back
            ' out of this text.
            cDrives = My.Computer.FileSystem.Drives
            lbFileSelect.Items.Clear()
            For Each cDriveInfo In cDrives
                Try
                    ' Reading VolumeLabel throws for drives that are not ready, such as an empty
                    ' card reader; "<n/a>" marks them so ItemSelected refuses to enter them.
                    sTmp = cDriveInfo.VolumeLabel
                Catch ex As Exception
                    sTmp = "<n/a>"
                End Try

                lbFileSelect.Items.Add(Strings.Left("[" & cDriveInfo.Name & "  " & sTmp & "]" & Space(35), 40))
            Next
            lFolder.Text = "Select drive"
            btnRoot.Enabled = False
            btnRoot.Text = ""
        Else
            Try
                If (cbFileTypes.SelectedIndex = 0) Then
                    ' Filter index 0 lists only the four G-code extensions; any other index lists
                    ' every file.
                    cFiles = My.Computer.FileSystem.GetFiles(sFolder, FileIO.SearchOption.SearchTopLevelOnly, "*.tap", "*.nc", "*.ngc", "*.txt")
                Else
                    cFiles = My.Computer.FileSystem.GetFiles(sFolder, FileIO.SearchOption.SearchTopLevelOnly, "*.*")
                End If
                cFolders = My.Computer.FileSystem.GetDirectories(sFolder, FileIO.SearchOption.SearchTopLevelOnly, "*.*")
            Catch ex As UnauthorizedAccessException
                ' A folder that may not be read is listed as empty, with "[..]" to leave it.
                tbStatusBox.AppendText(ex.Message & Environment.NewLine)
                cFiles = New List(Of String)().AsReadOnly
                cFolders = cFiles
            End Try

            ' iLen serves twice: paths over 42 characters are shortened in lFolder, and paths of 3
            ' characters or fewer, such as "C:\", get no "[..]" row.
            iLen = Len(sFolder)
            iCount = -1
            'remove reparse point folders
            For jCount = 0 To cFolders.Count - 1
                fiFile = My.Computer.FileSystem.GetFileInfo(cFolders(jCount))
                If Not fiFile.Attributes.HasFlag(IO.FileAttributes.ReparsePoint) Then
                    lList.Add(fiFile.FullName)
                End If
            Next
            cFolders = lList.AsReadOnly

            For Each sTmp In cFolders
                fiFile = My.Computer.FileSystem.GetFileInfo(sTmp)
                lbFileSelect.Items.Add(Strings.Left("[" & fiFile.Name & "]" & Space(31), 34) & " <DIR>")
                iCount = iCount + 1
            Next
            ' Keeps the label at 42 characters: a 50-character path shows as "..." plus its last
            ' 39 characters.
            If (iLen > 42) Then
                lFolder.Text = "..." & Strings.Right(sFolder, 39)
            Else
                lFolder.Text = sFolder
            End If
            ' Clearing here leaves only the rows added below, so each listing is rebuilt from
            ' empty.
            lbFileSelect.Items.Clear()
            ' iCount tracks the index of the row just added, so the row matching LastFile can be
            ' selected.
            iCount = -1
            If (iLen > 3) Then
                lbFileSelect.Items.Add(Strings.Left("[..]" & Space(31), 34) & " <DIR>")
                iCount = iCount + 1
            End If

            For Each sTmp In cFolders
                fiFile = My.Computer.FileSystem.GetFileInfo(sTmp)
                If Not fiFile.Attributes.HasFlag(IO.FileAttributes.ReparsePoint) Then
                    lbFileSelect.Items.Add(Strings.Left("[" & fiFile.Name & "]" & Space(31), 34) & " <DIR>")
                    iCount = iCount + 1
                End If
            Next

            For Each sTmp In cFiles
                fiFile = My.Computer.FileSystem.GetFileInfo(sTmp)
                ' The row shows the name without its extension, cut to 33 characters plus ".."
                ' when longer than 35, then padded to 35 with the extension after a space;
                ' "bracket.nc" becomes "bracket" padded, then " nc".
                sTmp = Strings.Left(fiFile.Name, fiFile.Name.Length - fiFile.Extension.Length)
                If sTmp.Length > 35 Then
                    sTmp = Strings.Left(sTmp, 33) & ".."
                End If
                lbFileSelect.Items.Add(Strings.Left(sTmp & Space(35), 35) & " " & Mid(fiFile.Extension, 2))
                iCount = iCount + 1
                ' Matching is on the full path, and LastFile is emptied after the first match.
                If (fiFile.FullName = LastFile) Then
                    lbFileSelect.SelectedIndex = iCount
                    LastFile = ""
                End If
            Next
            btnRoot.Enabled = True
            ' The root button shows the drive root of the current folder in upper case, for
            ' example "C:\".
            btnRoot.Text = IO.Path.GetPathRoot(sFolder).ToUpper
        End If

        ' A fresh listing with no matching LastFile starts with its first row selected.
        If lbFileSelect.SelectedIndex = -1 Then
            lbFileSelect.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    '''     Check what files/folders are selected & update.
    ''' </summary>
    Private Sub ItemSelected()
        Dim sName As String
        Dim iPos As Integer
        Dim sFullName As String
        Dim sTmp As String
        Dim iTmp As Integer


        ' Maps the selected row back to a drive, a folder or a file by index and then enters it or
        ' opens it; nothing happens when no row is selected.
        If (lbFileSelect.SelectedIndex > -1) Then
            If (bSelectDrive) Then
                sName = lbFileSelect.SelectedItem.ToString
                ' Drive rows look like "[C:\  Label]" padded with spaces. Dropping "[", the drive
                ' name and two spaces, trimming and removing the final "]" leaves the label.
                ' "<n/a>" means the label could not be read.
                sName = sName.Substring(cDrives(lbFileSelect.SelectedIndex).Name.Length + 3).Trim
                sName = Strings.Left(sName, sName.Length - 1)
                If Not (sName = "<n/a>") Then
                    ' A drive name such as "C:\" ends in the separator, so the new folder is
                    ' treated as a root with no "[..]" row.
                    sFolder = cDrives(lbFileSelect.SelectedIndex).Name
                    bSelectDrive = False
                    UpdateFiles()
                Else
                    'Not ready/no disk
                    tbStatusBox.AppendText(cDrives(lbFileSelect.SelectedIndex).Name & " is not ready" & Environment.NewLine)
                End If
            Else
                'up one level
                If (Strings.Left(lbFileSelect.SelectedItem, 4) = "[..]") Then
                    ' The folder being left is kept so its row can be reselected after listing the
                    ' parent.
                    sFullName = sFolder
                    iPos = 0
                    sFolder = System.IO.Directory.GetParent(sFolder).FullName
                    UpdateFiles()
                    'find folder is in new list (or first selection)
                    For Each sTmp In cFolders
                        If (sTmp = sFullName) Then
                            If (Strings.Right(sFolder, 1) = IO.Path.DirectorySeparatorChar) Then
                                lbFileSelect.SelectedIndex = iPos
                            Else
                                lbFileSelect.SelectedIndex = iPos + 1
                            End If
                        End If
                        iPos = iPos + 1
                    Next
                ElseIf (Strings.Left(lbFileSelect.SelectedItem, 1) = "[") Then
                    ' Folder rows start right after the "[..]" row: in "C:\Jobs", row 1 maps to
                    ' cFolders(0); in "C:\", row 0 does.
                    iTmp = lbFileSelect.SelectedIndex
                    If Not (Strings.Right(sFolder, 1) = IO.Path.DirectorySeparatorChar) Then
                        'Not root folder
                        iTmp = iTmp - 1
                    End If
                    sFolder = cFolders(iTmp)
                    UpdateFiles()
                Else
                    iTmp = lbFileSelect.SelectedIndex
                    If Not (Strings.Right(sFolder, 1) = IO.Path.DirectorySeparatorChar) Then
                        'Not root folder
                        iTmp = iTmp - 1
                    End If
                    ' With "[..]" and two folders, row 4 maps to 4 - 1 - 2 = 1, the second file in
                    ' cFiles.
                    iTmp = iTmp - cFolders.Count 'Skip past folders entries
                    If Not (DoFileOpen Is Nothing) Then
                        DoFileOpen.Invoke(cFiles(iTmp))
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    '''     When a different item is selected, start preview timer.
    ''' </summary>
    Private Sub lbFileSelect_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lbFileSelect.SelectedIndexChanged
        ' Restarting the timer only on a real index change gives a debounce: a preview starts once
        ' the selection rests for a full timer interval.
        If (iLastSelectedIndex <> lbFileSelect.SelectedIndex) Then
            If (lbFileSelect.SelectedIndex > -1) Then
                'start preview timer
                If (tmrViewTimer.Enabled) Then
                    tmrViewTimer.Stop()
                Else
                    tmrViewTimer.Enabled = True
                End If
                tmrViewTimer.Start()
            Else
                ' With nothing selected the pending preview is cancelled.
                tmrViewTimer.Stop()
                tmrViewTimer.Enabled = False
            End If
            iLastSelectedIndex = lbFileSelect.SelectedIndex
        End If
    End Sub

    ''' <summary>
    '''     On double click, check selection
    ''' </summary>
    Private Sub lbFileSelect_DoubleClick(sender As Object, e As EventArgs) Handles lbFileSelect.DoubleClick
        ItemSelected()
    End Sub

    ''' <summary>
    '''     Enter key pressed: check item(s) selected
    ''' </summary>
    Private Sub lbFileSelect_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles lbFileSelect.KeyPress
        ' Enter acts like double-click; Handled stops the key being processed further by the list
        ' box.
        If (e.KeyChar = ChrW(13)) Then
            ItemSelected()
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    '''     File type changed: update lists & reset selection
    ''' </summary>
    Private Sub cbFileTypes_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbFileTypes.SelectedIndexChanged
        UpdateFiles()
        ' Selection is reset to row 0 because the old index may point at a different file after
        ' refiltering.
        lbFileSelect.SelectedIndex = 0
        lbFileSelect.Focus()
    End Sub

    ''' <summary>
    '''     Refresh button pressed: update lists
    ''' </summary>
    Private Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click
        UpdateFiles()
        lbFileSelect.Focus()
    End Sub

    ''' <summary>
    '''     Root button pressed: update lists
    ''' </summary>
    Private Sub btnRoot_Click(sender As Object, e As EventArgs) Handles btnRoot.Click
        ' The root of the current folder, for example "C:\".
        sFolder = IO.Path.GetPathRoot(sFolder)
        UpdateFiles()
        lbFileSelect.Focus()
    End Sub

    ''' <summary>
    '''     Drives button pressed: update lists
    ''' </summary>
    Private Sub btnDrives_Click(sender As Object, e As EventArgs) Handles btnDrives.Click
        ' Drive mode is left again only when ItemSelected enters a readable drive.
        bSelectDrive = True
        UpdateFiles()
        lbFileSelect.Focus()
    End Sub

    ''' <summary>
    '''     Preview timer: preview selected G-Code file
    ''' </summary>
    Private Sub tmrViewTimer_Tick(sender As Object, e As EventArgs) Handles tmrViewTimer.Tick
        Dim iTmp As Integer

        ' The timer is one-shot: each selection change arms it and the tick disarms it.
        tmrViewTimer.Stop()
        tmrViewTimer.Enabled = False
        If Not (bSelectDrive) Then
            If (lbFileSelect.SelectedIndex > -1) Then
                ' Rows starting with "[" are "[..]" or folders, which clear the preview; drive
                ' rows also start with "[" but drive mode is excluded above.
                If Not (Strings.Left(lbFileSelect.SelectedItem, 1) = "[") Then
                    iTmp = lbFileSelect.SelectedIndex
                    If Not (Strings.Right(sFolder, 1) = IO.Path.DirectorySeparatorChar) Then
                        'Not root folder
                        iTmp = iTmp - 1
                    End If
                    ' Same index arithmetic as ItemSelected: one row is skipped for "[..]" outside
                    ' a root, then every folder row.
                    iTmp = iTmp - cFolders.Count 'Skip past folders entries
                    If Not (DoPreview Is Nothing) Then
                        DoPreview.Invoke(cFiles(iTmp))
                    End If
                Else
                    ClearPreview.Invoke()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    '''     Open button pressed: load file
    ''' </summary>
    Private Sub btnOpen_Click(sender As Object, e As EventArgs) Handles btnOpen.Click
        ItemSelected()
    End Sub

    ''' <summary>
    '''     Cancel button pressed: close form (without load)
    ''' </summary>
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' Clearing LastOpenedFile means the next open does not preselect a file; the current
        ' folder is still saved by SelectorClosing.
        My.Computer.Registry.SetValue(sBase, "LastOpenedFile", "")
        Me.Close()
    End Sub

    Private Sub PreviewSample(ByVal sFileName As String)

    End Sub

    Private Sub ClearPreviewSample()

    End Sub

    Private Sub FileOpenSample(ByVal sFileName As String)


    End Sub

    Private Sub QuickViewLoad()
        'Maximize window
        Me.MinimumSize = Me.Size
        Me.WindowState = FormWindowState.Maximized

        'Set mouse control defaults
        MouseControl.Move = False
        MouseControl.Rotate = False

        'Set view defaults
        ViewControl.DeltaX = 0
        ViewControl.DeltaY = 0

        'Update view buttons & read user-specific settings
        UserRotX = My.Computer.Registry.GetValue(sBase, "UserRotateX", 90)
        UserRotY = My.Computer.Registry.GetValue(sBase, "UserRotateY", 0)
        SelectColorSet(1)

        ' The "&" makes Alt+3 the button's shortcut; btnRotSave_Click sets the same text format.
        btnUser.Text = "&3 " & UserRotX.ToString & "°/" & UserRotY.ToString & "°"

        ' Default 2 makes finished loads open in the ISO view; this call also checks the matching
        ' radio button.
        SetSelectOnOpen(My.Computer.Registry.GetValue(sBase, "SelectOnOpen", 2))

        ' Warning and error buttons stay off until LoadFinished finds entries to show.
        btnWarning.Enabled = False
        btnError.Enabled = False

        glcCompass.Enabled = True
        glcPathView.Enabled = True

        'G-code offsets
        LoadFixturePos()
    End Sub

    Private Sub LoadFixturePos()
        ' Each offset is machine minus work position: with machine X 120 and work X 20 the offset
        ' is 100, so a program minimum of X -5 lies at machine X 95.
        FixturePosXYZ = New Point3D(UC.GetXmachpos - UC.GetXpos, UC.GetYmachpos - UC.GetYpos, UC.GetZmachpos - UC.GetZpos)
        FixturePosABC = New Point3D(UC.GetAmachpos - UC.GetApos, UC.GetBmachpos - UC.GetBpos, UC.GetCmachpos - UC.GetCpos)
    End Sub

    Private Sub QuickViewShown()
        Dim iItems As Integer
        Dim iCount As Integer

        'Reset gcode reader
        Code = New GCode.GCodeLoader(cView, tbStatusBox, pbStatusBar, AddressOf Me.LoadFinished)
        ' The loader gets a status box, a progress bar and LoadFinished as the callback it calls
        ' when a load ends.
        iItems = UC.GetMaxVar
        ' ReDim with the upper bound GetMaxVar gives GetMaxVar + 1 elements, so the loop below
        ' reads every index from 0 to GetMaxVar.
        ReDim UCMemory(iItems)
        For iCount = 0 To iItems
            UCMemory(iCount) = UC.Getvar(iCount) 'read variable
        Next
        Code.SetStartupMemory(UCMemory) 'Set variables from UC
        ' The text read from field 877 is passed to the loader as its active modal;
        ' btnWarning_Click shows it back through Code.GetActiveModal.
        Code.SetActiveModal(UC.Getfield(True, 877)) 'Set activemodal

        ' Called before any file is loaded, so the axis labels start in their empty "n/a" state.
        Me.ShowWorkArea()
    End Sub

    Private Sub QuickViewClosing()
        ' The loader is aborted before the view settings are written.
        Code.Abort()
        My.Computer.Registry.SetValue(sBase, "UserRotateX", UserRotX)
        My.Computer.Registry.SetValue(sBase, "UserRotateY", UserRotY)
        My.Computer.Registry.SetValue(sBase, "SelectOnOpen", SelectOnOpen)
    End Sub

    Private Sub QuickViewClose()
        ' Disabled controls paint only a black frame, which keeps both GL views idle during the
        ' close.
        glcCompass.Enabled = False
        glcPathView.Enabled = False
    End Sub

    ''' <summary>
    ''' Load: After controls have been created (view)
    ''' </summary>
    Private Sub glcPathView_Load(sender As Object, e As EventArgs) Handles glcPathView.Load
        ' Black is the clear colour of the path view; the compass sets its own in glcCompass_Load.
        GL.ClearColor(Color.Black)
    End Sub

    ''' <summary>
    '''     Paint: Draw view
    ''' </summary>
    Private Sub glcPathView_Paint(sender As Object, e As PaintEventArgs) Handles glcPathView.Paint
        ' Draws in one pass: the projection from CalculateView's bounds with pan, zoom and
        ' rotation, then the axis lines or origin dot, the lathe guides, the path from cView, and
        ' finally the dashed bounding box.
        Dim dXleft As Double
        Dim dYleft As Double
        Dim dXright As Double
        Dim dYright As Double
        Dim dXcenter As Double
        Dim dYcenter As Double
        Dim dRatio As Double
        Dim ptCurr As GCode.ViewElement
        Dim XCurr As Double
        Dim YCurr As Double
        Dim ZCurr As Double
        Dim ptPoint As Point3D
        Dim ptPrevious As Point3D
        Dim bLaser As Boolean
        Dim bTracePre As Boolean
        Dim cColor00Acc As Color
        Dim cColor01Acc As Color
        Dim cColor02Acc As Color

        ' Both views are GLControls on the same thread, so the path view must be made current or
        ' the GL calls would go to the compass context.
        glcPathView.MakeCurrent()
        GL.Clear(ClearBufferMask.ColorBufferBit)
        GL.Clear(ClearBufferMask.DepthBufferBit)

        ' DoLoadFile disables the view while the loader fills cView, so during a load only a black
        ' frame is shown.
        If Not glcPathView.Enabled Then
            GraphicsContext.CurrentContext.SwapInterval = 1
            glcPathView.SwapBuffers()
            Exit Sub
        End If

        'Obtain rectangle for screen
        If Not IsViewCalculated Then CalculateView()

        ' Extents are the fitted bounds minus the committed pan and the view center. Bottom and
        ' Top feed the lower and upper Y extents passed to GL.Ortho.
        dXleft = r2dArea.Left - ViewControl.DeltaX - p3dViewOffset.X
        dXright = r2dArea.Right - ViewControl.DeltaX - p3dViewOffset.X
        dYleft = r2dArea.Bottom - ViewControl.DeltaY - p3dViewOffset.Y
        dYright = r2dArea.Top - ViewControl.DeltaY - p3dViewOffset.Y

        ' During a left drag the live pan is applied on top of the committed one;
        ' ValidateMouseMove later folds it into ViewControl.
        If MouseControl.Move Then
            dXleft = dXleft - MouseControl.DeltaX
            dXright = dXright - MouseControl.DeltaX
            dYleft = dYleft - MouseControl.DeltaY
            dYright = dYright - MouseControl.DeltaY
        End If

        ' Dividing by ZoomPercent / 100 shrinks the visible range: at 200, extents of -50..50
        ' become -25..25, so the path looks twice as large and stays centred.
        dXleft = dXleft / ZoomPercent * 100
        dXright = dXright / ZoomPercent * 100
        dYleft = dYleft / ZoomPercent * 100
        dYright = dYright / ZoomPercent * 100

        'Set the viewport to fill entire control, and reset the matrix
        'so the coordinates are the same regardless of the size of the control
        GL.MatrixMode(MatrixMode.Projection)
        GL.LoadIdentity()
        GL.Viewport(0, 0, glcPathView.Width, glcPathView.Height)
        ' Depth runs from -1000 to 1000 in model units after centring, so geometry further than
        ' 1000 units from the view center in depth is clipped.
        GL.Ortho(dXleft, dXright, dYleft, dYright, -1000, 1000)

        ' Rotation is about Y first and then X, with the axes negated; during a right drag the
        ' live mouse degrees are added.
        If MouseControl.Rotate Then
            GL.Rotate(RotateY + MouseControl.DeltaX, 0.0, -1.0, 0.0)
            GL.Rotate(RotateX + MouseControl.DeltaY, -1.0, 0.0, 0.0)
        Else
            GL.Rotate(RotateY, 0, -1, 0)
            GL.Rotate(RotateX, -1, 0, 0)
        End If

        ' The axis lines run from the program origin, at -p3dViewOffset after centring, to each
        ' side of r3dNullContainer plus 20% of its largest span: spans of 100, 50 and 10 give 20
        ' units past each edge.
        If (r3dArea.IsOK And NeedContainer) Then
            'Draw container
            GL.Enable(EnableCap.LineStipple)
            GL.LineStipple(1, CShort(&H101))
            dRatio = Math.Max(r3dNullContainer.dX2 - r3dNullContainer.dX1, Math.Max(r3dNullContainer.dY2 - r3dNullContainer.dY1, r3dNullContainer.dZ2 - r3dNullContainer.dZ1)) * 0.2
            GL.Begin(PrimitiveType.LineStrip)
            GL.Color3(Color.White)
            GL.Vertex3(-p3dViewOffset.dX, -p3dViewOffset.dY, -p3dViewOffset.dZ)
            GL.Vertex3(r3dNullContainer.dX1 - dRatio, -p3dViewOffset.dY, -p3dViewOffset.dZ)
            GL.End()

            GL.Begin(PrimitiveType.LineStrip)
            GL.Vertex3(-p3dViewOffset.dX, -p3dViewOffset.dY, -p3dViewOffset.dZ)
            GL.Vertex3(r3dNullContainer.dX2 + dRatio, -p3dViewOffset.dY, -p3dViewOffset.dZ)
            GL.End()

            GL.Begin(PrimitiveType.LineStrip)
            GL.Vertex3(-p3dViewOffset.dX, -p3dViewOffset.dY, -p3dViewOffset.dZ)
            GL.Vertex3(-p3dViewOffset.dX, r3dNullContainer.dY1 - dRatio, -p3dViewOffset.dZ)
            GL.End()

            GL.Begin(PrimitiveType.LineStrip)
            GL.Vertex3(-p3dViewOffset.dX, -p3dViewOffset.dY, -p3dViewOffset.dZ)
            GL.Vertex3(-p3dViewOffset.dX, r3dNullContainer.dY2 + dRatio, -p3dViewOffset.dZ)
            GL.End()

            GL.Begin(PrimitiveType.LineStrip)
            GL.Vertex3(-p3dViewOffset.dX, -p3dViewOffset.dY, -p3dViewOffset.dZ)
            GL.Vertex3(-p3dViewOffset.dX, -p3dViewOffset.dY, r3dNullContainer.dZ1 - dRatio)
            GL.End()

            GL.Begin(PrimitiveType.LineStrip)
            GL.Vertex3(-p3dViewOffset.dX, -p3dViewOffset.dY, -p3dViewOffset.dZ)
            GL.Vertex3(-p3dViewOffset.dX, -p3dViewOffset.dY, r3dNullContainer.dZ2 + dRatio)
            GL.End()

            GL.Disable(EnableCap.LineStipple)
        Else
            'Draw dot
            GL.Begin(PrimitiveType.Points)
            GL.Color3(Color.Cyan)
            GL.Vertex3(-p3dViewOffset.dX, -p3dViewOffset.dY, 0)
            GL.End()
        End If

        ' In lathe mode dashed white guides run at Z 0 from the origin to the four edges of the
        ' fitted 2D area; a missing edge counts as 0.
        If ((LatheMode) And (r2dArea.IsOK())) Then
            'Draw lathe X and Z-
            dXcenter = IIf(r2dArea.Left.HasValue, r2dArea.Left, 0.0) - p3dViewOffset.dX
            dXright = IIf(r2dArea.Right.HasValue, r2dArea.Right, 0.0) - p3dViewOffset.dX
            dYcenter = IIf(r2dArea.Top.HasValue, r2dArea.Top, 0.0) - p3dViewOffset.dY
            dYright = IIf(r2dArea.Bottom.HasValue, r2dArea.Bottom, 0.0) - p3dViewOffset.dY

            GL.Enable(EnableCap.LineStipple)
            GL.LineStipple(1, CShort(&H101))

            'Draw lines
            GL.Begin(PrimitiveType.LineStrip)
            GL.Color3(Color.White)
            GL.Vertex3(-p3dViewOffset.dX, -p3dViewOffset.dY, 0)
            GL.Vertex3(dXcenter, -p3dViewOffset.dY, 0)
            GL.End()

            GL.Begin(PrimitiveType.LineStrip)
            GL.Color3(Color.White)
            GL.Vertex3(-p3dViewOffset.dX, -p3dViewOffset.dY, 0)
            GL.Vertex3(dXright, -p3dViewOffset.dY, 0)
            GL.End()

            GL.Begin(PrimitiveType.LineStrip)
            GL.Color3(Color.White)
            GL.Vertex3(-p3dViewOffset.dX, -p3dViewOffset.dY, 0)
            GL.Vertex3(-p3dViewOffset.dX, dYcenter, 0)
            GL.End()

            GL.Begin(PrimitiveType.LineStrip)
            GL.Color3(Color.White)
            GL.Vertex3(-p3dViewOffset.dX, -p3dViewOffset.dY, 0)
            GL.Vertex3(-p3dViewOffset.dX, dYright, 0)
            GL.End()

            GL.Disable(EnableCap.LineStipple)
        End If

        ' The path is one long LineStrip broken only where stipple or colour handling needs it;
        ' with smooth shading each segment blends from the previous vertex's colour to its own.
        If (cView.Count > 0) Then
            GL.ShadeModel(ShadingModel.Smooth)
            GL.Begin(PrimitiveType.LineStrip)
            ' ptPoint carries each axis over from earlier elements, so an element giving only Z
            ' keeps the last X and Y; nothing is drawn until ptPoint.IsOK holds.
            ptPoint = New Point3D()
            XCurr = 0
            YCurr = 0
            ZCurr = 0
            ptPrevious = New Point3D()
            bTracePre = False
            bLaser = False
            cColor00Acc = cColor00
            cColor01Acc = cColor01
            cColor02Acc = cColor02
            For Each ptCurr In cView
                ' When drills are hidden, code 83 elements are skipped entirely, so ptPrevious is
                ' not updated and the strip runs straight past them to the next drawn point.
                If (ptCurr.GCode <> 83) Or (cbShowDrills.Checked) Then
                    If (ptCurr.Coord.X.HasValue) Then
                        ptPoint.X = ptCurr.Coord.X - p3dViewOffset.X
                    End If
                    If (ptCurr.Coord.Y.HasValue) Then
                        ptPoint.Y = ptCurr.Coord.Y - p3dViewOffset.Y
                    End If
                    If (ptCurr.Coord.Z.HasValue) Then
                        ptPoint.Z = ptCurr.Coord.Z - p3dViewOffset.Z
                    End If
                    If (ptPoint.IsOK) Then
                        XCurr = ptPoint.X
                        YCurr = ptPoint.Y
                        ZCurr = ptPoint.Z

                        ' Each element falls into one of three bands: the traced range, the traced
                        ' preview range, or normal drawing, checked in that order.
                        If ((ptCurr.LineNo >= TraceStart) AndAlso (ptCurr.LineNo <= TraceEnd)) Then
                            ' Leaving the stippled preview band: the stippled strip is closed and
                            ' a solid one reopened at the previous point, so the path shows no
                            ' gap.
                            If (bTracePre) Then
                                'Force end point of traced path
                                GL.End()
                                GL.Disable(EnableCap.LineStipple)
                                GL.Begin(PrimitiveType.LineStrip)
                                If (ptPrevious.IsOK) Then
                                    GL.Vertex3(ptPrevious.dX, ptPrevious.dY, ptPrevious.dZ)
                                Else
                                    GL.Vertex3(XCurr, YCurr, ZCurr)
                                End If
                                bTracePre = False
                            End If
                            GL.Color3(cColorTr)
                            ' Only codes 0, 1, 2, 31, 33, 3301, 52 and 76, plus 83 when drills are
                            ' shown, add a vertex; other codes still move ptPrevious.
                            Select Case ptCurr.GCode
                                Case 0, 1, 2, 31, 33, 3301, 52, 76
                                    GL.Vertex3(XCurr, YCurr, ZCurr)
                                Case 83
                                    If cbShowDrills.Checked Then
                                        GL.Vertex3(XCurr, YCurr, ZCurr)
                                    End If
                            End Select
                        ElseIf ((ptCurr.LineNo >= TracePreStart) AndAlso (ptCurr.LineNo <= TracePreEnd)) Then
                            ' Entering the preview band closes the current strip and opens a
                            ' stippled orange one starting at the previous point.
                            If Not (bTracePre) Then
                                'Force end & start point of traced path preview
                                GL.End()
                                GL.Enable(EnableCap.LineStipple)
                                GL.LineStipple(3, CUShort(&HAAAA))
                                GL.Begin(PrimitiveType.LineStrip)
                                GL.Color3(Color.Orange)
                                If (ptPrevious.IsOK) Then
                                    GL.Vertex3(ptPrevious.dX, ptPrevious.dY, ptPrevious.dZ)
                                Else
                                    GL.Vertex3(XCurr, YCurr, ZCurr)
                                End If
                                bTracePre = True
                            End If
                            Select Case ptCurr.GCode
                                Case 0, 1, 2, 31, 33, 3301, 52, 76
                                    GL.Vertex3(XCurr, YCurr, ZCurr)
                                Case 83
                                    If cbShowDrills.Checked Then
                                        GL.Vertex3(XCurr, YCurr, ZCurr)
                                    End If
                            End Select
                        Else
                            ' Leaving the preview band into normal drawing reopens a solid strip
                            ' at the previous point, as in the traced band.
                            If (bTracePre) Then
                                'Force end & start point before laser
                                GL.End()
                                GL.Disable(EnableCap.LineStipple)
                                GL.Begin(PrimitiveType.LineStrip)
                                If (ptPrevious.IsOK) Then
                                    GL.Vertex3(ptPrevious.dX, ptPrevious.dY, ptPrevious.dZ)
                                Else
                                    GL.Vertex3(XCurr, YCurr, ZCurr)
                                End If
                                bTracePre = False
                            End If
                            ' Only the colours for codes 0, 1 and 2 switch with the Laser flag;
                            ' the others keep their single colour.
                            If (ptCurr.Laser <> bLaser) Then
                                'Force beginning & end points
                                If (ptCurr.Laser) Then
                                    cColor00Acc = cColor00L
                                    cColor01Acc = cColor01L
                                    cColor02Acc = cColor02L
                                Else
                                    cColor00Acc = cColor00
                                    cColor01Acc = cColor01
                                    cColor02Acc = cColor02
                                End If
                                bLaser = ptCurr.Laser
                            End If
                            Select Case ptCurr.GCode
                                ' A rapid move is drawn as its own dashed segment from the
                                ' previous point, then a solid strip is reopened at the current
                                ' point. That restart vertex keeps the rapid colour, so with
                                ' smooth shading the next feed segment fades from it.
                                Case 0
                                    GL.End()
                                    GL.Enable(EnableCap.LineStipple)
                                    GL.LineStipple(4, CUShort(&HAAAA))
                                    GL.Begin(PrimitiveType.Lines)
                                    GL.Color3(cColor00Acc)
                                    If (ptPrevious.IsOK) Then
                                        GL.Vertex3(ptPrevious.dX, ptPrevious.dY, ptPrevious.dZ)
                                    Else
                                        GL.Vertex3(XCurr, YCurr, ZCurr)
                                    End If
                                    GL.Vertex3(XCurr, YCurr, ZCurr)
                                    GL.End()
                                    GL.Disable(EnableCap.LineStipple)
                                    GL.Begin(PrimitiveType.LineStrip)
                                    GL.Vertex3(XCurr, YCurr, ZCurr)
                                Case 1
                                    ' Colour is applied per vertex, so the segment ending here
                                    ' blends from the previous vertex's colour into cColor01Acc.
                                    GL.Color3(cColor01Acc)
                                    GL.Vertex3(XCurr, YCurr, ZCurr)
                                Case 2
                                    GL.Color3(cColor02Acc)
                                    GL.Vertex3(XCurr, YCurr, ZCurr)
                                Case 31
                                    GL.Color3(cColor31)
                                    GL.Vertex3(XCurr, YCurr, ZCurr)
                                Case 33
                                    GL.Color3(cColor33)
                                    GL.Vertex3(XCurr, YCurr, ZCurr)
                                Case 3301
                                    GL.Color3(cColor3301)
                                    GL.Vertex3(XCurr, YCurr, ZCurr)
                                ' Drawn like a rapid move as a dashed separate segment, but always
                                ' in cColor52, whatever the Laser flag.
                                Case 52
                                    GL.End()
                                    GL.Enable(EnableCap.LineStipple)
                                    GL.LineStipple(4, CUShort(&HAAAA))
                                    GL.Begin(PrimitiveType.Lines)
                                    GL.Color3(cColor52)
                                    If (ptPrevious.IsOK) Then
                                        GL.Vertex3(ptPrevious.dX, ptPrevious.dY, ptPrevious.dZ)
                                    Else
                                        GL.Vertex3(XCurr, YCurr, ZCurr)
                                    End If
                                    GL.Vertex3(XCurr, YCurr, ZCurr)
                                    GL.End()
                                    GL.Disable(EnableCap.LineStipple)
                                    GL.Begin(PrimitiveType.LineStrip)
                                    GL.Vertex3(XCurr, YCurr, ZCurr)
                                Case 76
                                    GL.Color3(cColor76)
                                    GL.Vertex3(XCurr, YCurr, ZCurr)
                                Case 83
                                    If cbShowDrills.Checked Then
                                        GL.Color3(cColor83)
                                        GL.Vertex3(XCurr, YCurr, ZCurr)
                                    End If
                            End Select
                        End If
                        ' ptPrevious follows every point that passed the IsOK check, drawn or not,
                        ' so the next dashed segment or restarted strip starts there.
                        ptPrevious.SetTo(ptPoint)
                    End If
                End If
            Next
            ' Closes whichever strip or segment group is open after the last element.
            GL.End()
        End If

        ' The dashed box has rectangles at Z1 and Z2 joined by four vertical edges; r3dContainer
        ' is already relative to the view center, so its corners are used directly.
        If ((r3dArea.IsOK) And (NeedContainer)) Then
            'Draw container
            GL.Enable(EnableCap.LineStipple)
            GL.LineStipple(1, CUShort(&HAAAA))
            GL.Color3(Color.DarkGray)

            GL.Begin(PrimitiveType.LineLoop)
            GL.Vertex3(r3dContainer.dX1, r3dContainer.dY1, r3dContainer.dZ1)
            GL.Vertex3(r3dContainer.dX1, r3dContainer.dY2, r3dContainer.dZ1)
            GL.Vertex3(r3dContainer.dX2, r3dContainer.dY2, r3dContainer.dZ1)
            GL.Vertex3(r3dContainer.dX2, r3dContainer.dY1, r3dContainer.dZ1)
            GL.End()

            GL.Begin(PrimitiveType.LineLoop)
            GL.Vertex3(r3dContainer.dX1, r3dContainer.dY1, r3dContainer.dZ2)
            GL.Vertex3(r3dContainer.dX1, r3dContainer.dY2, r3dContainer.dZ2)
            GL.Vertex3(r3dContainer.dX2, r3dContainer.dY2, r3dContainer.dZ2)
            GL.Vertex3(r3dContainer.dX2, r3dContainer.dY1, r3dContainer.dZ2)
            GL.End()

            GL.Begin(PrimitiveType.LineStrip)
            GL.Vertex3(r3dContainer.dX1, r3dContainer.dY1, r3dContainer.dZ1)
            GL.Vertex3(r3dContainer.dX1, r3dContainer.dY1, r3dContainer.dZ2)
            GL.End()

            GL.Begin(PrimitiveType.LineStrip)
            GL.Vertex3(r3dContainer.dX1, r3dContainer.dY2, r3dContainer.dZ1)
            GL.Vertex3(r3dContainer.dX1, r3dContainer.dY2, r3dContainer.dZ2)
            GL.End()

            GL.Begin(PrimitiveType.LineStrip)
            GL.Vertex3(r3dContainer.dX2, r3dContainer.dY2, r3dContainer.dZ1)
            GL.Vertex3(r3dContainer.dX2, r3dContainer.dY2, r3dContainer.dZ2)
            GL.End()

            GL.Begin(PrimitiveType.LineStrip)
            GL.Vertex3(r3dContainer.dX2, r3dContainer.dY1, r3dContainer.dZ1)
            GL.Vertex3(r3dContainer.dX2, r3dContainer.dY1, r3dContainer.dZ2)
            GL.End()

            GL.Disable(EnableCap.LineStipple)
        End If

        GraphicsContext.CurrentContext.SwapInterval = 1
        ' SwapInterval 1 syncs the swap to the display refresh; the compass is then invalidated so
        ' it follows every path repaint, including live rotation.
        glcPathView.SwapBuffers()

        'Draw compass
        glcCompass.Invalidate()
    End Sub

    ''' <summary>
    ''' Resize: Recalculate view
    ''' </summary>
    Private Sub glcPathView_Resize(sender As Object, e As EventArgs) Handles glcPathView.Resize
        ' Bounds depend on the control's aspect ratio, so a resize forces CalculateView on the
        ' next paint.
        IsViewCalculated = False
    End Sub

    Private Sub CalculateView()
        ' Derives the bounds paint uses: it gathers 2D and 3D bounds from cView, pads them for
        ' depth under rotation, widens them to the control's aspect ratio with a 1% margin, then
        ' computes the view center and the container boxes.
        Dim ptCoord As New Point2D
        Dim ptCoord3D As New Point3D
        Dim dItemWidthRatio As Double
        Dim dItemHeightRatio As Double
        Dim dItem As Double
        Dim dThickRatio As Double
        Dim dTmp As Double
        Dim dThickness As Double
        Dim dThick As Double

        'Reset coordinates
        r2dArea.Invalidate()
        r3dArea.Invalidate()

        'Calculate X, Y & Z only, we don't support rotary axis in this mode
        If cView.Count > 0 Then
            ' Axes carry over between elements as in paint: a point joins the 2D bounds once X and
            ' Y are known and the 3D bounds once all three are.
            For Each itemCurrent As GCode.ViewElement In cView
                If itemCurrent.Coord.X.HasValue Then
                    ptCoord.X = itemCurrent.Coord.X
                    ptCoord3D.X = itemCurrent.Coord.X
                End If
                If itemCurrent.Coord.Y.HasValue Then
                    ptCoord.Y = itemCurrent.Coord.Y
                    ptCoord3D.Y = itemCurrent.Coord.Y
                End If
                If itemCurrent.Coord.Z.HasValue Then
                    ptCoord3D.Z = itemCurrent.Coord.Z
                End If

                If (ptCoord.IsOK) Then r2dArea.Add(ptCoord)
                If (ptCoord3D.IsOK) Then r3dArea.Add(ptCoord3D)
            Next
        End If

        If r2dArea.IsOK Then
            ' Control width-to-height ratio, compared below with the path's own width-to-height
            ' ratio.
            dItemWidthRatio = glcPathView.Width / glcPathView.Height
            dItemHeightRatio = r2dArea.W / r2dArea.H
            dItem = 0
            dTmp = 0
            dThickness = 0

            If (r3dArea.IsOK()) Then
                dThickRatio = 2
                ' Half the path's depth, used as padding when rotation turns depth toward the
                ' screen.
                dThickness = r3dArea.D / dThickRatio
            End If

            'Add thickness to rectangle; add one dimension back if one of the axis is turned horizontal/vertical
            dThickness = Math.Max((dThickness * Math.Sin(RotateY * Math.PI / 180)), (dThickness * Math.Sin(RotateX * Math.PI / 180)))
            ' Corner points pushed out by dThickness are added on each side. With depth 20 and
            ' RotateX 90, sin gives 1 and 10 units are added; in the top view at 0/0 nothing is
            ' added.
            r2dArea.Add(r2dArea.Left - dThickness, r2dArea.Bottom - dThickness)
            r2dArea.Add(r2dArea.Right + dThickness, r2dArea.Top + dThickness)

            ' Widens the short side to match the control. For an 800x400 control (ratio 2) and a
            ' 100x100 path (ratio 1), the second branch gives 2*100 = 200 and adds (200-100)/2 =
            ' 50 left and right, so 200x100 fills the view.
            If (dItemHeightRatio > dItemWidthRatio) Then
                dThickRatio = 2
                ' For a 400x800 control (ratio 0.5) and a 100x100 path, the needed height is
                ' (1/0.5)*100 = 200, so 50 is added above and below.
                dTmp = (1 / dItemWidthRatio) * r2dArea.W
                dItem = (dTmp - r2dArea.H) / dThickRatio
                'Add diff to y1 & y2
                r2dArea.Add(r2dArea.Right, r2dArea.Top + dItem)
                r2dArea.Add(r2dArea.Left, r2dArea.Bottom - dItem)
            ElseIf (dItemHeightRatio < dItemWidthRatio) Then
                dThickRatio = 2

                dTmp = dItemWidthRatio * r2dArea.H
                'Add diff to x1 & x2
                dItem = (dTmp - r2dArea.W) / dThickRatio
                r2dArea.Add(r2dArea.Left - dItem, r2dArea.Bottom)
                r2dArea.Add(r2dArea.Right + dItem, r2dArea.Top)
            End If

            'Make soure > 0 (for safety)
            dThickRatio = 0.01
            ' A 1% margin on each side keeps the path off the edges: a width of 200 gains 2 units
            ' left and right.
            dItem = dThickRatio * r2dArea.W
            dTmp = dThickRatio * r2dArea.H
            ptCoord.X = r2dArea.Left - dItem
            ptCoord.Y = r2dArea.Bottom - dTmp
            r2dArea.Add(ptCoord)
            ptCoord.X = r2dArea.Right + dItem
            ptCoord.Y = r2dArea.Top + dTmp
            r2dArea.Add(ptCoord)

            If (r3dArea.IsOK()) Then
                'Make sure > 0 (for safety)
                dThickRatio = 0.01
                dItem = dThickRatio * r3dArea.W
                dTmp = dThickRatio * r3dArea.H
                dThickness = dThickRatio * r3dArea.D
                ' The 3D box is padded by the smallest of the three 1% margins, so it grows
                ' equally on every axis.
                dThick = Math.Min(Math.Min(dItem, dTmp), dThickness)
                r3dArea.Add(r3dArea.X1 - dThick, r3dArea.Y1 - dThick, r3dArea.Z1 - dThick)
                r3dArea.Add(r3dArea.X2 + dThick, r3dArea.Y2 + dThick, r3dArea.Z2 + dThick)
            End If
        Else
            ' With no 2D bounds the area becomes the single point at the origin, and the 3D bounds
            ' are invalidated so no container is drawn.
            r2dArea.Add(0, 0)
            r3dArea.Invalidate()
        End If

        'Modify offset to make zoom stay in middle
        With ViewControl
            ' Model units per pixel at zoom 100: a fitted width of 200 on an 800-pixel control
            ' gives 0.25, so a 40-pixel drag pans 10 units.
            .DeltaRatio = ((r2dArea.W) / (glcPathView.Width))
        End With
        ' The center of the fitted area becomes the view offset; paint subtracts it from the
        ' extents and from every vertex.
        p3dViewOffset.X = r2dArea.X + (r2dArea.W / 2)
        p3dViewOffset.Y = r2dArea.Y + (r2dArea.H / 2)
        p3dViewOffset.Z = 0

        If (r3dArea.IsOK) Then
            ' The Z center comes from the 3D bounds, so rotated views turn around the middle of
            ' the path's depth.
            p3dViewOffset.Z = r3dArea.Z1 + (r3dArea.D / 2)

            r3dContainer.Invalidate()
            r3dContainer.Add(r3dArea.X1 - p3dViewOffset.X, r3dArea.Y1 - p3dViewOffset.Y, r3dArea.Z1 - p3dViewOffset.Z)
            r3dContainer.Add(r3dArea.X2 - p3dViewOffset.X, r3dArea.Y2 - p3dViewOffset.Y, r3dArea.Z2 - p3dViewOffset.Z)

            r3dNullContainer.Invalidate()
            r3dNullContainer.Add(r3dContainer.X1, r3dContainer.Y1, r3dContainer.Z1)
            r3dNullContainer.Add(r3dContainer.X2, r3dContainer.Y2, r3dContainer.Z2)
            ' The program origin, after centring, is added so the null container always reaches it
            ' and the axis lines can start there.
            r3dNullContainer.Add(-p3dViewOffset.dX, -p3dViewOffset.dY, -p3dViewOffset.dZ)
        End If
        IsViewCalculated = True
    End Sub

    Private Sub ShowWorkArea()
        ' Fills the min, max and size labels from the loader's XYZ and ABC work areas; for ABC the
        ' X, Y and Z sides of the Rectangle3D hold A, B and C. An axis missing either bound shows
        ' "n/a" and size 0.
        Dim rArea As Rectangle3D
        Dim bX, bY, bZ, bA, bB, bC As Boolean

        ' Each flag records that its axis has both bounds, so the limit checks below skip axes
        ' without a range.
        bX = False
        bY = False
        bZ = False
        bA = False
        bB = False
        bC = False

        'Update labels
        rArea = New Rectangle3D(Code.WorkArea)
        If (rArea.X1.HasValue And rArea.X2.HasValue) Then
            Me.lMinX.Text = Utils.d2s(rArea.dX1, 4, 10)
            Me.lMaxX.Text = Utils.d2s(rArea.dX2, 4, 10)
            Me.lSizeX.Text = Utils.d2s(rArea.dX2 - rArea.dX1, 4, 10)
            bX = True
        Else
            Me.lMinX.Text = "    n/a   "
            Me.lMaxX.Text = "    n/a   "
            Me.lSizeX.Text = Utils.d2s(0, 4, 10)
        End If

        If (rArea.Y1.HasValue And rArea.Y2.HasValue) Then
            Me.lMinY.Text = Utils.d2s(rArea.dY1, 4, 10)
            Me.lMaxY.Text = Utils.d2s(rArea.dY2, 4, 10)
            Me.lSizeY.Text = Utils.d2s(rArea.dY2 - rArea.dY1, 4, 10)
            bY = True
        Else
            Me.lMinY.Text = "    n/a   "
            Me.lMaxY.Text = "    n/a   "
            Me.lSizeY.Text = Utils.d2s(0, 4, 10)
        End If

        If (rArea.Z1.HasValue And rArea.Z2.HasValue) Then
            Me.lMinZ.Text = Utils.d2s(rArea.dZ1, 4, 10)
            Me.lMaxZ.Text = Utils.d2s(rArea.dZ2, 4, 10)
            Me.lSizeZ.Text = Utils.d2s(rArea.dZ2 - rArea.dZ1, 4, 10)
            bZ = True
        Else
            Me.lMinZ.Text = "    n/a   "
            Me.lMaxZ.Text = "    n/a   "
            Me.lSizeZ.Text = Utils.d2s(0, 4, 10)
        End If

        rArea = New Rectangle3D(Code.WorkAreaABC)
        If (rArea.X1.HasValue And rArea.X2.HasValue) Then
            Me.lMinA.Text = Utils.d2s(rArea.dX1, 4, 10)
            Me.lMaxA.Text = Utils.d2s(rArea.dX2, 4, 10)
            Me.lSizeA.Text = Utils.d2s(rArea.dX2 - rArea.dX1, 4, 10)
            bA = True
        Else
            Me.lMinA.Text = "    n/a   "
            Me.lMaxA.Text = "    n/a   "
            Me.lSizeA.Text = Utils.d2s(0, 4, 10)
        End If

        If (rArea.Y1.HasValue And rArea.Y2.HasValue) Then
            Me.lMinB.Text = Utils.d2s(rArea.dY1, 4, 10)
            Me.lMaxB.Text = Utils.d2s(rArea.dY2, 4, 10)
            Me.lSizeB.Text = Utils.d2s(rArea.dY2 - rArea.dY1, 4, 10)
            bB = True
        Else
            Me.lMinB.Text = "    n/a   "
            Me.lMaxB.Text = "    n/a   "
            Me.lSizeB.Text = Utils.d2s(0, 4, 10)
        End If

        If (rArea.Z1.HasValue And rArea.Z2.HasValue) Then
            Me.lMinC.Text = Utils.d2s(rArea.dZ1, 4, 10)
            Me.lMaxC.Text = Utils.d2s(rArea.dZ2, 4, 10)
            Me.lSizeC.Text = Utils.d2s(rArea.dZ2 - rArea.dZ1, 4, 10)
            bC = True
        Else
            Me.lMinC.Text = "    n/a   "
            Me.lMaxC.Text = "    n/a   "
            Me.lSizeC.Text = Utils.d2s(0, 4, 10)
        End If

        ' All twelve labels are reset first, so an orange mark from a previous file does not
        ' remain.
        lMinX.BackColor = Control.DefaultBackColor
        lMaxX.BackColor = Control.DefaultBackColor
        lMinY.BackColor = Control.DefaultBackColor
        lMaxY.BackColor = Control.DefaultBackColor
        lMinZ.BackColor = Control.DefaultBackColor
        lMaxZ.BackColor = Control.DefaultBackColor
        lMinA.BackColor = Control.DefaultBackColor
        lMaxA.BackColor = Control.DefaultBackColor
        lMinB.BackColor = Control.DefaultBackColor
        lMaxB.BackColor = Control.DefaultBackColor
        lMinC.BackColor = Control.DefaultBackColor
        lMaxC.BackColor = Control.DefaultBackColor

        ' Checks run only while UC.GetLED(67) is on, and per axis only while its checkbox reads
        ' true. The program bound plus the fixture offset is compared with the field, and equality
        ' already marks the label orange: an offset of 100 and a minimum of -5 give 95, marked
        ' when the field holds 95 or more.
        If (UC.GetLED(67)) Then
            'Soft limits
            If (UC.Getcheckboxstate(True, 1) And bX) Then
                If (FixturePosXYZ.dX + Code.WorkArea.dX1 <= UC.Getfielddouble(True, 11)) Then lMinX.BackColor = Color.Orange
                If (FixturePosXYZ.dX + Code.WorkArea.dX2 >= UC.Getfielddouble(True, 12)) Then lMaxX.BackColor = Color.Orange
            End If
            If (UC.Getcheckboxstate(True, 10) And bY) Then
                If (FixturePosXYZ.dY + Code.WorkArea.dY1 <= UC.Getfielddouble(True, 26)) Then lMinY.BackColor = Color.Orange
                If (FixturePosXYZ.dY + Code.WorkArea.dY2 >= UC.Getfielddouble(True, 27)) Then lMaxY.BackColor = Color.Orange
            End If
            If (UC.Getcheckboxstate(True, 19) And bZ) Then
                If (FixturePosXYZ.dZ + Code.WorkArea.dZ1 <= UC.Getfielddouble(True, 41)) Then lMinZ.BackColor = Color.Orange
                If (FixturePosXYZ.dZ + Code.WorkArea.dZ2 >= UC.Getfielddouble(True, 42)) Then lMaxZ.BackColor = Color.Orange
            End If
            If (UC.Getcheckboxstate(True, 28) And bA) Then
                If (FixturePosABC.dX + Code.WorkAreaABC.dX1 <= UC.Getfielddouble(True, 56)) Then lMinA.BackColor = Color.Orange
                If (FixturePosABC.dX + Code.WorkAreaABC.dX2 >= UC.Getfielddouble(True, 57)) Then lMaxA.BackColor = Color.Orange
            End If
            If (UC.Getcheckboxstate(True, 37) And bB) Then
                If (FixturePosABC.dY + Code.WorkAreaABC.dY1 <= UC.Getfielddouble(True, 71)) Then lMinB.BackColor = Color.Orange
                If (FixturePosABC.dY + Code.WorkAreaABC.dY2 >= UC.Getfielddouble(True, 72)) Then lMaxB.BackColor = Color.Orange
            End If
            If (UC.Getcheckboxstate(True, 46) And bC) Then
                If (FixturePosABC.dZ + Code.WorkAreaABC.dZ1 <= UC.Getfielddouble(True, 86)) Then lMinC.BackColor = Color.Orange
                If (FixturePosABC.dZ + Code.WorkAreaABC.dZ2 >= UC.Getfielddouble(True, 87)) Then lMaxC.BackColor = Color.Orange
            End If
        End If
    End Sub


    ''' <summary>
    ''' Any value other than 2 selects set 1. In set 2 the laser colours equal the normal ones, so
    ''' the Laser flag changes nothing visible.
    ''' </summary>
    Public Sub SelectColorSet(ByVal iSet As Object)
        Select Case iSet
            Case 2
                cColor00 = Color.Red
                cColor01 = Color.DarkCyan
                cColor02 = Color.DarkCyan
                cColor00L = Color.Red
                cColor01L = Color.DarkCyan
                cColor02L = Color.DarkCyan
                cColor31 = Color.DarkCyan
                cColor33 = Color.DarkCyan
                cColor3301 = Color.DarkCyan
                cColor52 = Color.DeepPink
                cColor76 = Color.DarkCyan
                cColor83 = Color.DarkCyan
                cColorTr = Color.Yellow
            Case Else '1#
                cColor00 = Color.Red
                cColor01 = Color.DarkCyan
                cColor02 = Color.Purple
                cColor00L = Color.Orange
                cColor01L = Color.Orange
                cColor02L = Color.Orange
                cColor31 = Color.Blue
                cColor33 = Color.BlueViolet
                cColor3301 = Color.OliveDrab
                cColor52 = Color.DeepPink
                cColor76 = Color.Fuchsia
                cColor83 = Color.Green
                cColorTr = Color.Yellow
        End Select
    End Sub

    ''' <summary>
    ''' The Object parameter is converted to Integer on assignment, rounding half to even, so a
    ''' Double of 2.5 becomes 2.
    ''' </summary>
    Private Sub SetRotateX(ByVal newValue As Object)
        'Update rotate x 
        RotateX = newValue
        ' btnRotSave shows the current rotation it would store as view 3.
        btnRotSave.Text = RotateX.ToString & "°/" & RotateY.ToString & "° to 3"
        glcPathView.Invalidate()
    End Sub

    Private Sub SetRotateY(ByVal newValue As Object)
        'Update rotate y 
        RotateY = newValue
        btnRotSave.Text = RotateX.ToString & "°/" & RotateY.ToString & "° to 3"
        glcPathView.Invalidate()
    End Sub

    Private Sub SetRotateXY(ByVal newValueX As Object, ByVal newValueY As Object)
        'Update rotate x & y
        RotateX = newValueX
        RotateY = newValueY
        btnRotSave.Text = RotateX.ToString & "°/" & RotateY.ToString & "° to 3"
        glcPathView.Invalidate()
    End Sub

    ''' <summary>
    ''' No range check happens here; glcPathView_MouseWheel keeps values between 10 and 1000.
    ''' </summary>
    Private Sub SetZoomPercent(ByVal newValue As Object)
        'Update zoom percent
        ZoomPercent = newValue
        glcPathView.Invalidate()
    End Sub

    ''' <summary>
    ''' Setting Checked fires the radio handlers, which call back here with the same value; the
    ''' second call changes nothing, so no further event fires. Values outside 1 to 3 are stored but
    ''' leave the radios as they were.
    ''' </summary>
    Private Sub SetSelectOnOpen(ByVal newValue As Object)
        'Update select on open

        SelectOnOpen = newValue
        Select Case SelectOnOpen
            Case 1
                rbOpen1.Checked = True
                rbOpen2.Checked = False
                rbOpen3.Checked = False
            Case 2
                rbOpen1.Checked = False
                rbOpen2.Checked = True
                rbOpen3.Checked = False
            Case 3
                rbOpen1.Checked = False
                rbOpen2.Checked = False
                rbOpen3.Checked = True
        End Select
    End Sub

    Private Sub ResetView()
        'Reset to view 1
        cbShowDrills.Checked = True
        SetRotateXY(0, 0)
    End Sub

    Private Sub SetISOView()
        'Reset to view 2
        SetRotateXY(25, 20)
    End Sub

    Private Sub btnResetView_Click(sender As Object, e As EventArgs) Handles btnResetView.Click
        'Reset to view 1
        ResetView()
        lbFileSelect.Focus()
    End Sub

    Private Sub btnISOView_Click(sender As Object, e As EventArgs) Handles btnISOView.Click
        'Reset to view 2
        SetISOView()
        lbFileSelect.Focus()
    End Sub

    Private Sub btnUser_Click(sender As Object, e As EventArgs) Handles btnUser.Click
        'Reset to view 3
        SetRotateXY(UserRotX, UserRotY)
        lbFileSelect.Focus()
    End Sub

    Private Sub btnRotSave_Click(sender As Object, e As EventArgs) Handles btnRotSave.Click
        'Set view 3

        UserRotX = RotateX
        UserRotY = RotateY
        btnUser.Text = "&3 " & UserRotX.ToString & "°/" & UserRotY.ToString & "°"
        lbFileSelect.Focus()
    End Sub

    Private Sub SetDefaultView()
        'Reset to default (based on select on open selection)
        Select Case SelectOnOpen
            Case 1
                ResetView()
            Case 2
                SetISOView()
            Case 3
                SetRotateXY(UserRotX, UserRotY)
        End Select
    End Sub

    ''' <summary>
    ''' Lathe mode locks the top view: the rotation buttons and radios are disabled, the container
    ''' is hidden, and right-drag rotation is refused in MouseDown. Leaving it restores the view
    ''' chosen for new loads.
    ''' </summary>
    Private Sub SetLatheMode(ByVal mode As Boolean)
        LatheMode = mode
        btnResetView.Enabled = Not (LatheMode)
        btnISOView.Enabled = Not (LatheMode)
        btnUser.Enabled = Not (LatheMode)
        btnRotSave.Enabled = Not (LatheMode)
        rbOpen1.Enabled = Not (LatheMode)
        rbOpen2.Enabled = Not (LatheMode)
        rbOpen3.Enabled = Not (LatheMode)
        NeedContainer = Not (LatheMode)

        If (LatheMode) Then
            ResetView()
        Else
            SetDefaultView()
        End If

        glcPathView.Invalidate()
    End Sub

    Private Sub AutoLatheModeCheck()
        Dim rMargin As New Rectangle3D
        Dim bLathe As Boolean = False
        Dim ptCenter As New Point3D(0, 0, 0)

        ' A file counts as lathe work when any element has code 33 or 76, or when its extent is
        ' non-zero in X and Z but zero in Y.
        If (cView.Count > 0) Then
            For Each ptCurr As GCode.ViewElement In cView
                rMargin.AddSafe(ptCurr.Coord)
                bLathe = (bLathe Or (ptCurr.GCode = 33) Or (ptCurr.GCode = 76))
            Next
        End If

        If (rMargin.HasWidth) Then
            ptCenter.X = rMargin.W
        End If

        If (rMargin.HasHeight) Then
            ptCenter.Y = rMargin.H
        End If

        If (rMargin.HasDepth) Then
            ptCenter.Z = rMargin.D
        End If

        If ((bLathe) Or ((ptCenter.X <> 0) And (ptCenter.Z <> 0) And (ptCenter.Y = 0))) Then
            'Set view compas for lathe
            If (cView.Count > 0) Then
                'Set view
                For Each ptCurr As GCode.ViewElement In cView
                    ' Each point is remapped in place from (X, Y, Z) to (Z, -X, Y), so in the top
                    ' view Z runs across and X runs down the screen. A second pass would rotate
                    ' the coordinates again, so this must run once per load, before CalculateView.
                    ptCenter.SetTo(ptCurr.Coord.Z, -ptCurr.Coord.X, ptCurr.Coord.Y)
                    ptCurr.Coord.SetTo(ptCenter)
                Next
            End If
            SetLatheMode(True)
        Else
            SetLatheMode(False)
        End If
    End Sub

    ''' <summary>
    ''' Load: After controls have been created (compass)
    ''' </summary>
    Private Sub glcCompass_Load(sender As Object, e As EventArgs) Handles glcCompass.Load
        ' Made current first so the clear colour is set on the compass context rather than the
        ' path view.
        glcCompass.MakeCurrent()
        GL.ClearColor(Color.Black)
    End Sub

    ''' <summary>
    '''     Paint: Draw Compass
    ''' </summary>
    Private Sub glcCompass_Paint(sender As Object, e As PaintEventArgs) Handles glcCompass.Paint
        ' The compass uses fixed extents of ±55 so its 50-unit axes always fit, with depth testing
        ' so nearer axes cover farther ones.
        glcCompass.MakeCurrent()
        GL.Clear(ClearBufferMask.ColorBufferBit)
        GL.Clear(ClearBufferMask.DepthBufferBit)

        'Set the viewport to fill entire control, and reset the matrix
        'so the coordinates are the same regardless of the size of the control
        GL.MatrixMode(MatrixMode.Projection)
        GL.LoadIdentity()
        GL.Viewport(0, 0, glcCompass.Width, glcCompass.Height)

        'Set where the edges of the control will be
        'in the model space so objects are drawn to the right scale
        GL.Ortho(-55, 55, -55, 55, -1000, 1000)

        GL.Enable(EnableCap.DepthTest)
        GL.DepthFunc(DepthFunction.Less)
        GL.Enable(EnableCap.LineSmooth)

        ' In lathe mode the compass uses a fixed rotation and ignores RotateX, RotateY and any
        ' mouse drag.
        If LatheMode Then
            'Lathe mode
            GL.Rotate(-90.0F, 0.0F, -1.0F, 0.0F)
            GL.Rotate(-90.0F, 0.0F, 0.0F, 1.0F)
        ElseIf MouseControl.Rotate Then
            GL.Rotate(RotateY + MouseControl.DeltaX, 0.0, -1.0, 0.0)
            GL.Rotate(RotateX + MouseControl.DeltaY, -1.0, 0.0, 0.0)
        Else
            GL.Rotate(RotateY, 0, -1, 0)
            GL.Rotate(RotateX, -1, 0, 0)
        End If

        GL.LineWidth(2)

        'Draw compass
        GL.Begin(PrimitiveType.Lines)
        ' Axis colours: red X, lime Y, dark cyan Z, with a cyan point at the origin.
        GL.Color3(Color.Red)
        GL.Vertex3(0.0, 0.0, 0.0)
        GL.Vertex3(50.0, 0.0, 0.0)
        GL.End()

        GL.Begin(PrimitiveType.Lines)
        GL.Color3(Color.Lime)
        GL.Vertex3(0.0, 0.0, 0.0)
        GL.Vertex3(0.0, 50.0, 0.0)
        GL.End()

        GL.Begin(PrimitiveType.Lines)
        GL.Color3(Color.DarkCyan)
        GL.Vertex3(0.0, 0.0, 0.0)
        GL.Vertex3(0.0, 0.0, 50.0)
        GL.End()

        GL.Begin(PrimitiveType.Points)
        GL.Color3(Color.Cyan)
        GL.Vertex3(0.0, 0.0, 0.0)
        GL.End()

        GraphicsContext.CurrentContext.SwapInterval = 1
        glcCompass.SwapBuffers()
    End Sub

    Private Sub cbShowDrills_CheckedChanged(sender As Object, e As EventArgs) Handles cbShowDrills.CheckedChanged
        ' Drill visibility changes only the drawing, so a repaint is enough; the bounds keep drill
        ' points.
        glcPathView.Invalidate()
        lbFileSelect.Focus()
    End Sub

    Private Sub glcPathView_DoubleClick(sender As Object, e As EventArgs) Handles glcPathView.DoubleClick
        ' Double-click clears pan and zoom and returns to the top view; ResetView's SetRotateXY
        ' triggers the repaint.
        ViewControl.DeltaX = 0
        ViewControl.DeltaY = 0
        ZoomPercent = 100
        ResetView()
    End Sub

    Private Sub ValidateMouseMove()

        ' Commits a pan: the live delta joins ViewControl. Paint subtracts both, so the image does
        ' not jump when the drag ends.
        MouseControl.Move = False
        MouseControl.Button = MouseButtons.None
        ViewControl.DeltaX = ViewControl.DeltaX + MouseControl.DeltaX
        ViewControl.DeltaY = ViewControl.DeltaY + MouseControl.DeltaY

        glcPathView.Invalidate()
    End Sub

    Private Sub ValidateMouseRotate()
        MouseControl.Rotate = False
        MouseControl.Button = MouseButtons.None
        ' Commits a rotation; MouseMove has already clamped the live delta so the result stays
        ' within ±180 degrees.
        SetRotateXY((RotateX + MouseControl.DeltaY), (RotateY + MouseControl.DeltaX))
    End Sub

    ''' <summary>
    ''' A second button pressed mid-drag cancels it: deltas are zeroed first, so both commits add
    ''' nothing and only trigger a repaint.
    ''' </summary>
    Private Sub AbortMouseMove()
        MouseControl.Move = False
        MouseControl.Rotate = False
        MouseControl.Button = MouseButtons.None
        MouseControl.DeltaX = 0
        MouseControl.DeltaY = 0
        ValidateMouseMove()
        ValidateMouseRotate()
    End Sub

    Private Sub glcPathView_MouseDown(sender As Object, e As MouseEventArgs) Handles glcPathView.MouseDown
        ' Only one drag at a time: a press while another button is held aborts the current drag.
        If (MouseControl.Button = MouseButtons.None) Then
            Select Case e.Button
                Case System.Windows.Forms.MouseButtons.Left
                    MouseControl.Move = True
                    MouseControl.Button = e.Button
                    MouseControl.StartX = e.X
                    MouseControl.StartY = e.Y
                    MouseControl.DeltaX = 0
                    MouseControl.DeltaY = 0
                Case System.Windows.Forms.MouseButtons.Right
                    ' Right-button rotation is refused in lathe mode, where the view stays fixed.
                    If Not (LatheMode) Then
                        MouseControl.Rotate = True
                        MouseControl.Button = e.Button
                        MouseControl.StartX = e.X
                        MouseControl.StartY = e.Y
                        MouseControl.DeltaX = 0
                        MouseControl.DeltaY = 0
                    End If
            End Select
        Else
            AbortMouseMove()
        End If
    End Sub

    Private Sub glcPathView_MouseUp(sender As Object, e As MouseEventArgs) Handles glcPathView.MouseUp
        ' Mouse up commits whichever drag was active; a release with no drag does nothing.
        If MouseControl.Move Then
            ValidateMouseMove()
        ElseIf MouseControl.Rotate Then
            ValidateMouseRotate()
        End If
    End Sub

    Private Sub glcPathView_MouseWheel(sender As Object, e As MouseEventArgs) Handles glcPathView.MouseWheel
        Dim iTmp As Integer
        ' Each wheel notch changes zoom by 10 percent, or 1 with Ctrl held. A step that would
        ' leave 10 to 1000 is refused, so 995 cannot go up by 10.
        iTmp = IIf(My.Computer.Keyboard.CtrlKeyDown, 1, 10)
        If e.Delta > 0 And (ZoomPercent + iTmp <= 1000) Then
            Me.SetZoomPercent(ZoomPercent + iTmp)
        ElseIf e.Delta < 0 And (ZoomPercent - iTmp >= 10) Then
            Me.SetZoomPercent(ZoomPercent - iTmp)
        End If
    End Sub

    Private Sub glcPathView_MouseMove(sender As Object, e As MouseEventArgs) Handles glcPathView.MouseMove
        If (MouseControl.Move) Then
            ' Pixels become model units through DeltaRatio; Y is inverted because screen Y grows
            ' downward while model Y grows upward.
            MouseControl.DeltaX = (e.X - MouseControl.StartX) * ViewControl.DeltaRatio
            MouseControl.DeltaY = (MouseControl.StartY - e.Y) * ViewControl.DeltaRatio
            glcPathView.Invalidate()
        ElseIf (MouseControl.Rotate) Then
            ' One degree per pixel. Each live delta is clamped so committed plus live stays within
            ' ±180: with RotateY at 170 a 30-pixel drag left is cut to 10.
            MouseControl.DeltaX = MouseControl.StartX - e.X
            MouseControl.DeltaY = MouseControl.StartY - e.Y
            If (RotateY + MouseControl.DeltaX > 180) Then
                MouseControl.DeltaX = 180 - RotateY
            ElseIf (RotateY + MouseControl.DeltaX < -180) Then
                MouseControl.DeltaX = -180 - RotateY
            End If
            If (RotateX + MouseControl.DeltaY > 180) Then
                MouseControl.DeltaY = 180 - RotateX
            ElseIf (RotateX + MouseControl.DeltaY < -180) Then
                MouseControl.DeltaY = -180 - RotateX
            End If

            glcPathView.Invalidate()
        End If
    End Sub

    Private Sub rbOpen1_CheckedChanged(sender As Object, e As EventArgs) Handles rbOpen1.CheckedChanged
        ' Only the button becoming checked stores the choice; the unchecked one's event passes
        ' through and just returns focus to the list.
        If rbOpen1.Checked Then Call SetSelectOnOpen(1)
        lbFileSelect.Focus()
    End Sub

    Private Sub rbOpen2_CheckedChanged(sender As Object, e As EventArgs) Handles rbOpen2.CheckedChanged
        If rbOpen2.Checked Then Call SetSelectOnOpen(2)
        lbFileSelect.Focus()
    End Sub

    Private Sub rbOpen3_CheckedChanged(sender As Object, e As EventArgs) Handles rbOpen3.CheckedChanged
        If rbOpen3.Checked Then Call SetSelectOnOpen(3)
        lbFileSelect.Focus()
    End Sub

    Private Sub AddError(ByVal ee As String)
        ' Each entry ends with CR LF so the message window shows one entry per line.
        sError = sError & ee & Chr(13) & Chr(10)
    End Sub

    Private Sub AddWarning(ByVal ww As String)
        sWarning = sWarning & ww & Chr(13) & Chr(10)
    End Sub

    ''' <summary>
    ''' Starts a preview: aborts and resets the loader, shows empty bounds, forces recalculation and
    ''' disables the view until LoadFinished enables it again. For a path that does not exist only
    ''' the title changes.
    ''' </summary>
    Private Sub DoLoadFile(ByVal sFileName As String)
        'Reset load
        Code.Abort()
        Code.ResetReader()
        Me.ShowWorkArea()
        IsViewCalculated = False
        glcPathView.Invalidate()
        'Disable view while loading
        glcPathView.Enabled = False
        ' Cleared so the warning and error buttons rebuild their text from the new load.
        sWarning = ""
        sError = ""

        btnWarning.Enabled = False
        btnError.Enabled = False
        ' The compatibility box returns to neutral until LoadFinished colours it.
        pbUCCompat.BackColor = SystemColors.Control

        If System.IO.File.Exists(sFileName) Then
            Me.Text = "QuickView - [" & sFileName & "]"
            Code.LoadFile(sFileName)
        Else
            Me.Text = "GCodeView"
        End If
    End Sub

    ''' <summary>
    ''' Called by the loader when a load ends. Pan, zoom and rotation are reset before
    ''' AutoLatheModeCheck so lathe mode can override the default view, and the view is enabled last
    ''' so the first paint sees remapped coordinates and fresh bounds.
    ''' </summary>
    Private Sub LoadFinished()
        'Finished: load lines, update info
        Me.ShowWorkArea()
        ViewControl.DeltaX = 0
        ViewControl.DeltaY = 0
        ZoomPercent = 100
        IsViewCalculated = False
        Me.SetDefaultView()
        If (Code.cWarning.Count > 0) Then btnWarning.Enabled = True
        If (Code.cError.Count > 0) Then btnError.Enabled = True
        ' Lime or red follows the loader's compatibility flag.
        If (Code.UCCNCCompatible) Then
            pbUCCompat.BackColor = Color.Lime
        Else
            pbUCCompat.BackColor = Color.Red
        End If
        AutoLatheModeCheck()
        glcPathView.Enabled = True
    End Sub

    Private Sub DoClearFile()
        ' Unlike DoLoadFile, the view stays enabled, so the next paint shows only the axis dot
        ' over an empty path.
        Code.Abort()
        Code.ResetReader()
        Me.ShowWorkArea()
        IsViewCalculated = False
        glcPathView.Invalidate()
        Me.Text = "QuickView"
    End Sub

    Private Sub DoOpenAndQuit(ByVal sFileName As String)
        ' Records the file for the next open, aborts the preview and closes the form; the close is
        ' first cancelled and handed to Closeform, so this method keeps running. The host load
        ' then starts on a background thread, and afterwards the lathe LED and button are applied.
        Dim thTmp As Threading.Thread
        Dim iLatheModeLED As Integer
        Dim iCount As Integer
        ' LatheMode belongs to the opened file only once its preview has finished: no preview is
        ' pending on the timer, and LoadFinished has enabled the view again.
        Dim bLatheKnown As Boolean = Not tmrViewTimer.Enabled And glcPathView.Enabled

        'Load file & close QuickView
        iLatheModeLED = Convert.ToInt32(UC.Readkey("DASH", "LatheModeLED", "-1"))

        My.Computer.Registry.SetValue(sBase, "LastOpenedFile", sFileName)
        Code.Abort()
        Me.Close()

        'Load file in thread
        thTmp = New Threading.Thread(Sub() UC.Loadfile(sFileName))
        ' The apartment state must be set before Start, and the thread takes this thread's
        ' culture. IsBackground keeps it from holding the process open.
        thTmp.CurrentCulture = System.Threading.Thread.CurrentThread.CurrentCulture
        thTmp.IsBackground = True
        thTmp.SetApartmentState(Threading.ApartmentState.STA)
        thTmp.Start()

        ' The wait ends when UC.IsLoading reads False or after 500 rounds of 10 ms, about five
        ' seconds; DoEvents keeps this form's messages flowing meanwhile.
        iCount = 500
        While UC.IsLoading And iCount > 0
            Threading.Thread.Sleep(10)
            Application.DoEvents()
            iCount = iCount - 1
        End While
        ' -1 means no LED number is configured, so the LED is left alone, as it is when the lathe
        ' mode of the file is not known yet. Otherwise that LED is set to match the detected mode.
        If (iLatheModeLED <> -1) And bLatheKnown Then
            UC.SetLED(LatheMode, iLatheModeLED)
        End If

        If LatheMode And bLatheKnown Then
            ' The button number depends on whether the version held by PluginMain is below
            ' MinimumVersion.
            If PluginMain.UCCNCVersion < UCCNCplugin.MinimumVersion Then
                UC.Callbutton(141)
            Else
                UC.Callbutton(1015)
            End If
        End If
    End Sub

    Private Sub tbStatusBox_DoubleClick(sender As Object, e As EventArgs) Handles tbStatusBox.DoubleClick
        ' Shows the timestamped trace of form phases gathered in PluginMain.sStatus.
        Message("tbStatusBox", PluginMain.sStatus)
    End Sub

    Private Sub btnWarning_Click(sender As Object, e As EventArgs) Handles btnWarning.Click
        Dim s As String
        Dim iCount As Integer = 0

        ' Text is built once per load and reused on later clicks. The 101st entry adds a note and
        ' stops, so at most 100 warnings are listed.
        If (sWarning = "") Then
            For Each ptDebug As GCode.GCodeLoader.TDebugMessage In Code.cWarning
                iCount = iCount + 1
                If (iCount > 100) Then
                    AddWarning(Chr(13) & Chr(10) & "Too many warnings, only first 100 displayed.")
                    Exit For
                End If
                ' PC 0 marks a warning raised by the active modal; any other PC is shown with the
                ' text from Code(ptDebug.PC - 1).
                If (ptDebug.PC = 0) Then
                    s = " in Active Modal: " & Code.GetActiveModal
                Else
                    s = " in line " & ptDebug.PC.ToString & ": " & Code(ptDebug.PC - 1)
                End If
                Select Case ptDebug.Code
                    Case GCode.GCodeLoader.eWarning.General
                        AddWarning(ptDebug.Str1 & s)
                    Case GCode.GCodeLoader.eWarning.MemUndef
                        AddWarning("Variable #" & ptDebug.Int1.ToString & " not initialized" & s)
                    Case GCode.GCodeLoader.eWarning.WordUndef
                        AddWarning("Unknown word '" & ptDebug.Str1 & "'" & s)
                    Case GCode.GCodeLoader.eWarning.NotSupported
                        AddWarning(ptDebug.Str1 & " not supported" & s)
                End Select
            Next
        End If

        Message("Warning", sWarning)
        lbFileSelect.Focus()
    End Sub

    Private Sub btnError_Click(sender As Object, e As EventArgs) Handles btnError.Click
        Dim iCount As Integer = 0

        ' Built once per load, at most 50 entries. Only entries with Code 0 produce text, each
        ' with Str2 and Str3 on their own lines and a blank line after.
        If (sError = "") Then
            For Each ptDebug As GCode.GCodeLoader.TDebugMessage In Code.cError
                iCount = iCount + 1
                If (iCount > 50) Then
                    AddError(Chr(13) & Chr(10) & "Too many errors, only first 50 displayed.")
                    Exit For
                End If

                Select Case ptDebug.Code
                    Case 0
                        sError = sError & ptDebug.Str1 & " in line " & ptDebug.PC.ToString & ": " & Code(ptDebug.PC - 1) & Chr(13) & Chr(10) & ptDebug.Str2 & Chr(13) & Chr(10) & ptDebug.Str3 & Chr(13) & Chr(10) & Chr(13) & Chr(10)
                End Select
            Next
        End If

        Message("Error", sError)
        lbFileSelect.Focus()
    End Sub

    Private Sub Message(ByRef head As String, ByRef text As String)
        ' The message window is modal and owned by this form, so the form waits until it is
        ' closed.
        Dim frmTmp As New MsgWindow(Me)
        frmTmp.Text = head
        frmTmp.TextBox1.Text = text
        frmTmp.ShowDialog()
    End Sub

    ''' <summary>
    '''     Resize form controls based on multiplier.
    ''' </summary>
    ''' <param name="myform">Form to resize.</param>
    ''' <param name="multi">Multiplier for size.</param>
    Friend Sub ResizeForm(ByRef myform As Form, ByVal multi As Double)
        ' Scales every control except glcPathView by multi. Horizontal positions are measured from
        ' the right edge, so a control at X 800 on a 1000-wide form is 200 from the edge, becomes
        ' 300 at 1.5 and moves to X 700; vertical positions scale from the top.
        Dim c As Control
        Dim t As Control
        Dim iWidth As Integer
        iWidth = myform.ClientSize.Width

        For Each c In myform.Controls
            If (c IsNot Me.glcPathView) Then
                c.Location = New Size((iWidth - ((iWidth - c.Location.X) * multi)), (c.Location.Y * multi))
                c.Size = New Size((c.Size.Width * multi), (c.Size.Height * multi))
                c.Font = New Font(c.Font.Name, (c.Font.Size * multi), c.Font.Style, c.Font.Unit)
            End If

            ' pInfo's children are also scaled, relative to pInfo's own corner rather than the
            ' form's right edge.
            If (c Is Me.pInfo) Then
                For Each t In c.Controls
                    t.Location = New Size((t.Location.X * multi), (t.Location.Y * multi))
                    t.Size = New Size((t.Size.Width * multi), (t.Size.Height * multi))
                    t.Font = New Font(t.Font.Name, (t.Font.Size * multi), t.Font.Style, t.Font.Unit)
                Next
            End If
        Next

        'Because of probably extra borders, width & height need to change
        glcPathView.Width = glcPathView.Width / (multi * 1.05)

        pbStatusBar.SetLabelLocation()

    End Sub

    ''' <summary>
    ''' Picks the screen containing the center of the host's main window as passed back through
    ''' ptLocation and szSize. If several screens contain it the last one in AllScreens wins; if
    ''' none does, the primary screen's bounds are returned.
    ''' </summary>
    Friend Function GetCurrentScreenBounds() As Rectangle
        Dim scrCurrent As System.Windows.Forms.Screen
        Dim ptLocation As System.Drawing.Point
        Dim szSize As System.Drawing.Size
        Dim iCenterX As Integer
        Dim iCenterY As Integer

        UC.Getmainwindowproperties(ptLocation, szSize)
        iCenterX = ptLocation.X + szSize.Width / 2
        iCenterY = ptLocation.Y + szSize.Height / 2
        scrCurrent = Nothing

        For Each scrItem As System.Windows.Forms.Screen In System.Windows.Forms.Screen.AllScreens
            If scrItem.Bounds.Contains(iCenterX, iCenterY) Then
                scrCurrent = scrItem
            End If
        Next
        If scrCurrent IsNot Nothing Then
            Return scrCurrent.Bounds
        End If
        Return System.Windows.Forms.Screen.PrimaryScreen.Bounds
    End Function
End Class
