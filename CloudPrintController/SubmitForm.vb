' Lets the user pick a file or web address and one of their cloud printers, then hands a print
' request to MainForm as a single CmdSep-delimited command. On load the form restores its layout
' and recent-file list, then asks MainForm for the printer list with SendCommand("PrinterList").
' Replies come back through PrinterListItem once per printer and then PrinterListReady, or
' PrinterListClose; these calls may come from another thread and are marshalled with Invoke.
' Selecting a printer fills the paper box from PrinterPaperNames, keyed by the printer's Google id
' kept in each item's Tag. Option Compare Text makes every "=" string comparison in this file
' case-insensitive.
Option Compare Text

Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Printing
Imports Microsoft.Win32

Partial Public Class SubmitForm

#Region "    SubmitForm"

    ''' <summary>
    ''' Writes a trace entry and, at verbose level, the current stack trace when the form is
    ''' disposed.
    ''' </summary>
    Private Sub SubmitForm_Disposed(sender As Object, e As System.EventArgs) Handles Me.Disposed
        If Tracing Then MyTrace(TraceLevel.Verbose)
        If Tracing Then MyTrace(TraceLevel.Verbose, Environment.StackTrace)

    End Sub

    ''' <summary>
    ''' Stays True until Load has restored the window position and columns, and goes back to True
    ''' when the form closes, so the Move and Resize handlers don't store positions set during
    ''' loading. Declared As Object but only ever holds a Boolean, so "Not FormLoad" is evaluated
    ''' late-bound.
    ''' </summary>
    Private FormLoad As Object = True
    ''' <summary>
    ''' Display name of the printer to reselect when the list arrives. LoadPrinters reads it from
    ''' the MRP registry value, and each new selection replaces it.
    ''' </summary>
    Dim LastPrinterName As String = ""
    ''' <summary>
    ''' Maps a printer's Google id (the item Tag) to its semicolon-separated paper names, with the
    ''' default first. LoadPrinters clears it. Adding an id that is already present raises an error.
    ''' </summary>
    Private PrinterPaperNames As New Collection
    ''' <summary>
    ''' The creator must set this before the form loads, because LoadPrinters sends its request
    ''' through it.
    ''' </summary>
    Public MainForm As MainForm

    Private Sub SubmitForm_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        FormLoad = True
    End Sub
    Private Sub SubmitForm_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Cancel, Submit and PrinterListClose all end in Close, so the column layout and the
        ' include-local choice are saved on every exit. The Boolean is stored as a DWord, 1 or 0.
        SaveColumns(Me.Name, PrinterList)
        Main.SystemRegistryKey.SetValue("IncludeLocalPrinters", IncludeLocalBox.Checked, RegistryValueKind.DWord)
    End Sub

    Private Sub SubmitForm_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        If e.KeyData = (Keys.F1) Then
            ' F1 opens Help.chm from the application folder at a fixed topic, and Handled stops
            ' further handling of the key.
            Help.ShowHelp(Me, My.Application.Info.DirectoryPath & "\Help.chm", HelpNavigator.TopicId, "80")
            e.Handled = True
        End If
    End Sub

    Private Sub SubmitForm_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        If Tracing Then MyTrace(TraceLevel.Info)

        ' Position and columns are restored while FormLoad is still True, so any Move or Resize
        ' events this raises store nothing. The checkbox is set before LoadPrinters because
        ' PrinterListItem filters on it. Setting Checked from code doesn't raise Click, so
        ' IncludeLocalBox_Click doesn't reload the list here.
        LocateScreen("SubmitWindow", Me)
        FixColumns(PrinterList)
        SetColumns(Me.Name, PrinterList)
        FormLoad = False
        ' The registry value is an Integer, and converting it to Boolean checks the box for any
        ' nonzero value.
        IncludeLocalBox.Checked = Main.SystemRegistryKey.GetValue("IncludeLocalPrinters", 0)

        LoadMRF()
        LoadPrinters()
    End Sub


    ''' <summary>
    ''' Clears the title, list, paper choices and paper map, and disables Submit until
    ''' PrinterListReady runs. The list itself arrives later, through the callbacks, after the
    ''' request is sent. Runs at load and whenever the include-local box is clicked.
    ''' </summary>
    Private Sub LoadPrinters()
        If Tracing Then MyTrace(TraceLevel.Info)
        TitleBox.Text = ""
        SubmitButton.Enabled = False

        PrinterList.Items.Clear()
        PaperBox.Text = ""
        PaperBox.Items.Clear()
        PrinterPaperNames.Clear()

        ' MRP holds the printer name saved by SaveMRF. The empty default matches no item in
        ' PrinterListReady.
        LastPrinterName = Main.SystemRegistryKey.GetValue("MRP", "")
        MainForm.SendCommand("PrinterList")
        SetStatusMessage(StatusMessageType.Processing, "Getting Printer List from Google Cloud Print...please wait.")
    End Sub

    Public Delegate Sub _PrinterListItem(ByVal Message As String)
    ''' <summary>
    ''' Receives one printer as CmdSep-separated fields, used as follows: 1 printer name, 2 Google
    ''' id, 3 type, 4 description, 5 location, 6 driver, 7 tags, 8 connection status, 9 display
    ''' name, 10 paper names, 11 owner id, 12 proxy id, 13 type detail, 14 and 15 status details.
    ''' From another thread the call is re-invoked on the UI thread, and any exception from that
    ''' call is discarded.
    ''' </summary>
    Public Sub PrinterListItem(ByVal Message As String)
        If PrinterList.InvokeRequired Then
            Dim d As New _PrinterListItem(AddressOf PrinterListItem)
            Try
                Me.Invoke(d, New Object() {Message})
            Catch
            End Try
        Else
            If Tracing Then MyTrace(TraceLevel.Info, Message)
            Dim Tokens() As String = Message.Split(CmdSep)
            ' With local printers excluded, a printer whose proxy field equals ProxyId is skipped.
            ' It gets no list row and no paper entry.
            If (Not IncludeLocalBox.Checked AndAlso Tokens(12) = ProxyId) Then
                Exit Sub
            End If

            Dim online As Boolean
            Dim Tags As String = ""
            Tags = Tokens(7)
            ' The row text is the display name, and the Tag is the Google id used both for paper
            ' lookup and as the printer id in the submit command.
            Dim I As ListViewItem = PrinterList.Items.Add(Tokens(9), "printer")
            I.Tag = Tokens(2)
            ' With this False, sub-items draw with the list's own colours, so the blue and dark
            ' gray set on the item below colour only the name column.
            I.UseItemStyleForSubItems = False
            ' String.Contains is case-sensitive even under Option Compare Text. Printers whose
            ' tags lack "^own" are shown in blue.
            If Not Tags.Contains("^own") Then
                I.ForeColor = Color.Blue
            End If

            Dim S As ListViewItem.ListViewSubItem = I.SubItems.Add(Tokens(5))
            S.Name = "location"

            S = I.SubItems.Add(Tokens(4))
            S.Name = "description"

            ' Tags are "name=value" pairs split by GetTag. An empty description falls back to the
            ' value of the "email" tag.
            If S.Text.Length = 0 And Tags.Contains("email") Then
                S.Text = GetTag(Tags, "email")
            End If

            S = I.SubItems.Add(Tokens(3))
            ' Both Chrome snapshot types are renamed and given the "android" icon. The FedEx,
            ' Drive and Docs checks are case-insensitive because of Option Compare Text.
            If S.Text.ToLower = "android_chrome_snapshot" Then
                S.Text = "Chrome-Android"
                I.ImageKey = "android"
            End If
            If S.Text.ToLower = "ios_chrome_snapshot" Then
                S.Text = "Chrome-IOS"
                I.ImageKey = "android"
            End If
            If S.Text = "FedEx" Then
                I.ImageKey = "fedex"
            End If
            If S.Text = "Drive" Or S.Text = "Docs" Then
                I.ImageKey = "drive"
            End If
            S.Name = "type"
            ' A non-empty detail field is appended in parentheses; for example, type "Drive" with
            ' detail "abc" shows "Drive (abc)".
            If Not String.IsNullOrEmpty(Tokens(13)) Then
                S.Text &= " (" & Tokens(13) & ")"
            End If


            S = I.SubItems.Add(Tokens(8))
            S.Name = "status"
            ' ONLINE and UNKNOWN count as online. OFFLINE and DORMANT gray out the name. Any other
            ' value is shown exactly as received and is not treated as online.
            Select Case S.Text.ToUpper
                Case "ONLINE"
                    S.Text = "Online"
                    online = True
                Case "OFFLINE"
                    I.ForeColor = Color.DarkGray
                    S.Text = "Offline"
                Case "DORMANT"
                    I.ForeColor = Color.DarkGray
                    S.Text = "Dormant"
                Case "UNKNOWN"
                    S.Text = "Unknown"
                    online = True
            End Select
            ' Online printers get field 15 appended in parentheses, or else field 14 unless it is
            ' "0". For example, "ONLINE" with field 15 empty and field 14 "3" shows "Online (3)".
            If online Then
                If Not Tokens(15).Length = 0 Then
                    S.Text &= " (" & Tokens(15) & ")"
                ElseIf Not Tokens(14).Length = 0 And Tokens(14) <> "0" Then
                    S.Text &= " (" & Tokens(14) & ")"
                End If
            End If

            ' The sub-item names are the keys that later code uses to read cells: location,
            ' printername, description and googleid.
            S = I.SubItems.Add(Tokens(1))
            S.Name = "printername"

            S = I.SubItems.Add(Tokens(6))
            S.Name = "driver"

            S = I.SubItems.Add(Tokens(11))
            S.Name = "ownerid"

            S = I.SubItems.Add(Tokens(2))
            S.Name = "googleid"

            ' Collection.Add takes the value first and the key second, so the paper list is stored
            ' under the Google id.
            PrinterPaperNames.Add(Tokens(10), I.Tag)
        End If
    End Sub
    Public Delegate Sub _PrinterListReady()
    ''' <summary>
    ''' Runs once after the last PrinterListItem. It selects the first row whose name matches
    ''' LastPrinterName, ignoring case, which fills the paper box through ItemSelectionChanged. It
    ''' then moves focus to the file box and enables Submit. Unlike PrinterListItem, its Invoke is
    ''' not wrapped in a Try.
    ''' </summary>
    Public Sub PrinterListReady()
        If PrinterList.InvokeRequired Then
            Dim d As New _PrinterListReady(AddressOf PrinterListReady)
            Me.Invoke(d)
        Else
            If Tracing Then MyTrace(TraceLevel.Info)
            For Each Item As ListViewItem In PrinterList.Items
                If Item.Text = LastPrinterName Then
                    Item.Selected = True
                    PrinterList.EnsureVisible(Item.Index)
                    Exit For ' jump out of loop immediately
                End If
            Next

            SetStatusMessage(StatusMessageType.Info, "Enter or browse for file to be printed, then select printer. Click Submit.")
            FileListBox.Select()
            SubmitButton.Enabled = True
        End If
    End Sub

    Private Sub CancelButton_Click(sender As System.Object, e As System.EventArgs) Handles CancelSubmitButton.Click
        If Tracing Then MyTrace(TraceLevel.Info)
        Me.Close()
    End Sub


    ''' <summary>
    ''' Needs a path and a selected printer. It then resolves the path, builds the command, sends
    ''' it, records the recent file and printer, and closes the form.
    ''' </summary>
    Private Sub SubmitButton_Click(sender As System.Object, e As System.EventArgs) Handles SubmitButton.Click
        Dim Command As String = ""
        If Tracing Then MyTrace(TraceLevel.Info, FileListBox.Text)
        If FileListBox.Text.Length = 0 Then
            SetStatusMessage(StatusMessageType.Warning, "File path is required.")
            FileListBox.Focus()
            Exit Sub
        End If
        If PrinterList.SelectedItems.Count = 0 Then
            SetStatusMessage(StatusMessageType.Warning, "Printer not selected.")
            Exit Sub
        End If

        Dim FilePath As String = FileListBox.Text
        Dim Temp As Boolean = False
        Dim RelatedTo As String = ""
        ' Any text beginning with "http", in any case, is treated as a web address. It skips the
        ' file checks and is sent with RelatedTo "URL".
        If Not (FilePath.ToLower.StartsWith("http")) Then
            Try
                ' For a UNC path, GetPathRoot returns the share root, and reading drive
                ' information for it raises the ArgumentException handled below.
                If My.Computer.FileSystem.GetDriveInfo(Path.GetPathRoot(FileListBox.Text)).DriveType = DriveType.Network Then
                    Try
                        SetStatusMessage(StatusMessageType.Processing, "Copying remote file to local temporary file...please wait.")
                        ' A file on a mapped network drive is copied to the temp folder under the
                        ' same file name. A cancel or a failed copy shows its reason and exits
                        ' without sending anything.
                        FilePath = My.Computer.FileSystem.SpecialDirectories.Temp & "\" & Path.GetFileName(FileListBox.Text)
                        ' AllDialogs shows the Windows copy progress and any overwrite prompt.
                        ' Temp then records that the path being sent is the copy, and it goes out
                        ' as the last field.
                        My.Computer.FileSystem.CopyFile(FileListBox.Text, FilePath, FileIO.UIOption.AllDialogs, FileIO.UICancelOption.ThrowException)
                        Temp = True
                    Catch ex As System.Exception
                        SetStatusMessage(StatusMessageType.Warning, ex.Message)
                        Exit Sub
                    End Try
                End If
            Catch ex As ArgumentException
                SetStatusMessage(StatusMessageType.Warning, "UNC Network Drives not allowed.")
                FileListBox.Focus()
                Exit Sub
            End Try
            ' Checks the path that will be sent, which is the temporary copy when one was made.
            If Not My.Computer.FileSystem.FileExists(FilePath) Then
                SetStatusMessage(StatusMessageType.Warning, "Invalid file path.")
                FileListBox.Focus()
                Exit Sub
            End If
            ' The extension of the typed path, without its dot; for example, "report.pdf" gives
            ' "pdf", and a name with no extension gives "".
            RelatedTo = Path.GetExtension(FileListBox.Text).Replace(".", "")
        Else
            RelatedTo = "URL"
        End If

        If Tracing Then MyTrace(TraceLevel.Info, "printer=" + PrinterList.SelectedItems(0).Name + ";id=" + PrinterList.SelectedItems(0).Tag)
        ' Fields in order, joined by CmdSep: "submit", printer id, title, file path, RelatedTo, an
        ' empty field, copies, "Landscape" or empty, zoom, paper name, and "True" or "False" for
        ' the temporary copy.
        Command = "submit" & CmdSep
        Command += PrinterList.SelectedItems(0).Tag
        Command &= CmdSep
        If TitleBox.Text.Length = 0 Then
            ' With no title typed, the last segment of the typed path or web address is used as
            ' the title.
            Command &= Path.GetFileName(FileListBox.Text)
        Else
            Command &= TitleBox.Text
        End If
        Command &= CmdSep
        Command &= FilePath
        Command &= CmdSep
        Command &= RelatedTo ' Related to: pdf, txt, 
        Command &= CmdSep
        Command &= ""
        Command &= CmdSep
        Command &= CopiesBox.Value.ToString
        Command &= CmdSep
        If LandscapeBox.Checked Then
            Command &= "Landscape"
        End If
        Command &= CmdSep
        Command &= ZoomBox.Value.ToString
        Command &= CmdSep
        Command &= PaperBox.Text
        Command &= CmdSep
        Command &= Temp.ToString

        If Tracing Then MyTrace(TraceLevel.Info, Command)

        MainForm.SendCommand(Command)
        ' Saves the path as typed, not the temporary copy, along with the selected printer's
        ' display name.
        SaveMRF(PrinterList.SelectedItems(0).Text)


        Me.Close()
    End Sub

    Private Sub BrowseButton_Click(sender As System.Object, e As System.EventArgs) Handles BrowseButton.Click
        If Tracing Then MyTrace(TraceLevel.Info)
        OpenFileDialog.InitialDirectory = ""
        OpenFileDialog.Filter = "All Files|*.*"
        If OpenFileDialog.ShowDialog(Me) = DialogResult.OK Then
            FileListBox.Text = OpenFileDialog.FileName
            ' Puts the caret at the end so the file name of a long path stays in view.
            FileListBox.SelectionStart = FileListBox.Text.Length
        End If
    End Sub

    ''' <summary>
    ''' Each click moves to the next view in the cycle Details, Tile, Large Icon, Small Icon, List,
    ''' and back to Details. The tooltip names the view now shown.
    ''' </summary>
    Private Sub ListFormatButton_Click(sender As System.Object, e As System.EventArgs) Handles ListFormatButton.Click
        If Tracing Then MyTrace(TraceLevel.Info)
        If PrinterList.View = View.Details Then
            PrinterList.View = View.Tile
            ToolTip.SetToolTip(ListFormatButton, "Tile")
        ElseIf PrinterList.View = View.LargeIcon Then
            PrinterList.View = View.SmallIcon
            ToolTip.SetToolTip(ListFormatButton, "Small Icon")
        ElseIf PrinterList.View = View.List Then
            PrinterList.View = View.Details
            ToolTip.SetToolTip(ListFormatButton, "Details")
        ElseIf PrinterList.View = View.SmallIcon Then
            PrinterList.View = View.List
            ToolTip.SetToolTip(ListFormatButton, "List")
        ElseIf PrinterList.View = View.Tile Then
            PrinterList.View = View.LargeIcon
            ToolTip.SetToolTip(ListFormatButton, "Large Icon")
        End If
    End Sub

    ''' <summary>
    ''' Chooses which icon SetStatusMessage puts beside the text; Clear removes the icon.
    ''' </summary>
    Private Enum StatusMessageType
        Clear
        Ok
        Info
        Warning
        [Error]
        Processing
    End Enum

    Private Sub SetStatusMessage(ByVal MessageType As StatusMessageType, ByVal Message As String)
        If Tracing Then MyTrace(TraceLevel.Info, Message)
        Select Case MessageType
            Case StatusMessageType.Info
                StatusMessage.Image = SmallImageList.Images.Item("info")
            Case StatusMessageType.Warning
                StatusMessage.Image = SmallImageList.Images.Item("warning")
            Case StatusMessageType.Error
                StatusMessage.Image = SmallImageList.Images.Item("error")
            Case StatusMessageType.Ok
                StatusMessage.Image = SmallImageList.Images.Item("ok")
            Case StatusMessageType.Processing
                StatusMessage.Image = SmallImageList.Images.Item("gear3")
            Case StatusMessageType.Clear
                StatusMessage.Image = Nothing
        End Select
        ' Util.TruncateLeft fits the text to the label width less 30 pixels, and line breaks are
        ' removed afterwards.
        Message = Util.TruncateLeft(Message, StatusMessage.Font, StatusMessage.Width - 30, True)

        StatusMessage.Text = Message.Replace(vbCrLf, "")
    End Sub

    ''' <summary>
    ''' Returns the value of the first "name=value" pair whose name matches, ignoring case, or "" if
    ''' none does. For example, Tags "a=1;email=b" with Name "email" returns "b", and a value
    ''' holding "=" is cut at it, so "k=x=y" gives "x" for "k".
    ''' </summary>
    Public Function GetTag(ByVal Tags As String, ByVal Name As String) As String
        If String.IsNullOrEmpty(Tags) Then Return ""
        Dim Params() As String = Tags.Split(";")
        For Each Param As String In Params
            Dim KeyPair() As String = Param.Split("=")
            If Name = KeyPair(0) Then Return KeyPair(1)
        Next
        Return ""
    End Function

    ''' <summary>
    ''' The menu stays closed until the list has loaded and something is selected. It also stays
    ''' closed if the port monitor's Ports key is missing. When the driver's monitor key for this OS
    ''' bitness exists, the Google-driver item is shown. The Contains check keeps its label suffix
    ''' from being appended more than once.
    ''' </summary>
    Private Sub PrinterContextMenu_Opening(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles PrinterContextMenu.Opening
        If Tracing Then MyTrace(TraceLevel.Info, )
        If PrinterList.SelectedItems.Count = 0 Or Not SubmitButton.Enabled Then
            e.Cancel = True
        Else
            Dim Key As Microsoft.Win32.RegistryKey
            Key = My.Computer.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Control\Print\Monitors\Cloud Print for Windows Port Monitor\Ports", False)
            If Key Is Nothing Then
                SetStatusMessage(StatusMessageType.Warning, "Cloud Print for Windows Virtual Printer not installed.")
                e.Cancel = True
                Exit Sub
            Else
                Key.Close()
                If Is64BitOperatingSystem() Then
                    Key = My.Computer.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Control\Print\Monitors\gcp_portmon64.dll", False)
                Else
                    Key = My.Computer.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Control\Print\Monitors\gcp_portmon.dll", False)
                End If
                If Not Key Is Nothing Then
                    If Not PrinterContextMenuCreateGooglePrinter.Text.Contains("Google") Then
                        PrinterContextMenuCreateGooglePrinter.Text &= " (Using Google Driver)"
                    End If
                    PrinterContextMenuCreateGooglePrinter.Enabled = True
                    PrinterContextMenuCreateGooglePrinter.Visible = True
                    Key.Close()
                End If
            End If

            ' The multiple-selection warning comes after the install checks, so a missing port
            ' monitor is reported first.
            If PrinterList.SelectedItems.Count <> 1 Then
                SetStatusMessage(StatusMessageType.Warning, "Only one printer can be selected.")
                e.Cancel = True
                Exit Sub
            End If
            ' The submitted-jobs item is shown only when ArchiveSubmitted is set.
            If ArchiveSubmitted Then
                PrinterContextMenuViewSubmitted.Enabled = True
                PrinterContextMenuViewSubmitted.Visible = True
            Else
                PrinterContextMenuViewSubmitted.Enabled = False
                PrinterContextMenuViewSubmitted.Visible = False
            End If

        End If

    End Sub

    ''' <summary>
    ''' Both create items share this handler, and the sender's name picks the driver and print
    ''' processor. A port key under the monitor's Ports key is created or reused, then a local print
    ''' queue bound to that port is installed.
    ''' </summary>
    Private Sub PrinterContextMenuCreatePrinter_Click(sender As Object, e As System.EventArgs) _
    Handles PrinterContextMenuCreatePrinter.Click, PrinterContextMenuCreateGooglePrinter.Click
        Dim m_PrintServer As LocalPrintServer = New LocalPrintServer()
        Dim ports As String() = New String(0) {}
        If Tracing Then MyTrace(TraceLevel.Info, sender.Name)
        ' When MainForm.CheckAccess returns True for this form, nothing is created.
        If MainForm.CheckAccess("submitform") Then
            Exit Sub
        End If

        SetStatusMessage(StatusMessageType.Info, "Creating new Windows Virtual Printer...")
        ' DoEvents lets the status text paint before the blocking registry and spooler work
        ' starts.
        Application.DoEvents()

        Dim PrinterName As String = PrinterList.SelectedItems(0).Text
        Dim Location As String = PrinterList.SelectedItems(0).SubItems("location").Text
        Dim ActualPrinterName As String = PrinterList.SelectedItems(0).SubItems("printername").text
        If Tracing Then MyTrace(TraceLevel.Info, "  GCP printer display name=" & PrinterName & ";actual printer name=" & ActualPrinterName)
        ' The port name always gets "-location" appended when the location is valid. The queue
        ' name gets it only when the display name equals the real printer name. For example,
        ' display "Office", real "HP1" and location "Floor 2 " give queue "Office" and port
        ' "Office-Floor 2".
        Dim PortName = PrinterName
        Dim p As PrintQueue
        If PrinterName = ActualPrinterName Then
            If Location.Length <> 0 AndAlso PrinterLocationValid(Location) Then
                PrinterName &= "-" & Location.TrimEnd(" ")
            End If
        End If
        If Location.Length <> 0 AndAlso PrinterLocationValid(Location) Then
            PortName &= "-" & Location.TrimEnd(" ")
        End If

        If Tracing Then MyTrace(TraceLevel.Info, "  creating printer=" & PrinterName)
        Dim DriverName As String
        Dim ProcName As String
        Try

            ' If the Ports key is missing, OpenSubKey returns Nothing and the next call throws
            ' into the Catch below.
            Dim MonitorKey As RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Control\Print\Monitors\Cloud Print for Windows Port Monitor\Ports", True)

            Dim PortKey As Microsoft.Win32.RegistryKey
            PortKey = MonitorKey.OpenSubKey(PortName, True)
            ' A new port gets its capture folder under SubmissionDirectoryPath, plus its flags and
            ' the Google id, and the spooler is restarted. An existing port only has
            ' UsePrinterName set to 1, with no restart.
            If PortKey Is Nothing Then
                If Tracing Then MyTrace(TraceLevel.Info, "  creating port=" & PortName)
                PortKey = MonitorKey.CreateSubKey(PortName, RegistryKeyPermissionCheck.ReadWriteSubTree)
                If PortKey Is Nothing Then
                    Throw (New Exception("Unable to create Port Monitor entry in Registry."))
                End If

                If Tracing Then MyTrace(TraceLevel.Info, "  capturedirectory=" & Main.SubmissionDirectoryPath & PortName)
                PortKey.SetValue("CaptureDirectory", Main.SubmissionDirectoryPath & PortName)
                PortKey.SetValue("RecordCapture", 0, RegistryValueKind.DWord)
                PortKey.SetValue("UsePrinterName", 1, RegistryValueKind.DWord)
                PortKey.SetValue("LastJobId", 0, RegistryValueKind.DWord)
                PortKey.SetValue("GCPId", PrinterList.SelectedItems(0).Tag)
                PortKey.Close()

                SetStatusMessage(StatusMessageType.Processing, "Restarting Windows Print Spooler...please wait.")
                Application.DoEvents()
                Util.RestartSpooler()
            Else
                If Tracing Then MyTrace(TraceLevel.Info, "  found port=" & PortName)
                PortKey.SetValue("UsePrinterName", 1, RegistryValueKind.DWord)
                PortKey.Close()
            End If
            MonitorKey.Close()
            ports(0) = PortName
            ' Late-bound Name lookup on the sender, compared without regard to case.
            If sender.name = "PrinterContextMenuCreateGooglePrinter" Then
                DriverName = "Google Cloud Printer"
                ProcName = "winprint"
            Else
                DriverName = "Cloud Print for Windows Virtual Printer"
                ProcName = "cpwPrint"
            End If
            If Tracing Then MyTrace(TraceLevel.Info, "  driver=" & DriverName & ";processor=" & ProcName & ";port=" & ports(0))
            ' The sub-item lookup by key ignores case, so "Description" finds the sub-item named
            ' "description".
            Dim comment As String = PrinterList.SelectedItems(0).SubItems("Description").Text
            Dim loc As String = "Google Cloud Print (using Cloud Print for Windows)"
            ' The queue comment is the printer description, and the location is a fixed label.
            ' Commit writes the new queue to the print server.
            p = m_PrintServer.InstallPrintQueue(PrinterName, DriverName, ports, ProcName, PrintQueueAttributes.ScheduleCompletedJobsFirst, Nothing, comment, loc, Nothing, Nothing, Nothing)

            m_PrintServer.Commit()
            Dim i As Integer = PostMessage(&HFFFF, &H1A, IntPtr.Zero, IntPtr.Zero)
            If Tracing Then MyTrace(TraceLevel.Verbose, "  postmessage=" & i.ToString)

            SetStatusMessage(StatusMessageType.Ok, "Virtual Printer Created.")
        Catch ex As Exception
            MyTrace(TraceLevel.Error, ex.ToString & ">" & PrinterName & "<")
            ' Only a "printer driver is unknown" failure is retried, with DefaultPrinterDriver and
            ' the cpwPrint processor, whichever menu item was used. The port is already in place
            ' from the first attempt.
            If ex.Message.Contains("printer driver is unknown") Then
                DriverName = DefaultPrinterDriver
                If Tracing Then MyTrace(TraceLevel.Info, "  driver=" & DriverName)

                Try
                    Dim comment As String = PrinterList.SelectedItems(0).SubItems("Description").Text
                    Dim loc As String = "Google Cloud Print (using Cloud Print for Windows)"
                    p = m_PrintServer.InstallPrintQueue(PrinterName, DriverName, ports, "cpwPrint", PrintQueueAttributes.ScheduleCompletedJobsFirst, Nothing, comment, loc, Nothing, Nothing, Nothing)
                    m_PrintServer.Commit()

                    SetStatusMessage(StatusMessageType.Ok, "Virtual Printer Created.")
                Catch ex2 As Exception
                    MyTrace(TraceLevel.Error, ex2.ToString & ">" & PrinterName & ":" & DriverName & "<")
                    ' Only the text after the last colon is shown; for example, "A: B: exists"
                    ' shows " exists".
                    Dim p1 As Integer = ex2.Message.LastIndexOf(":")
                    Dim MessageText As String
                    If Not p1 = -1 Then
                        MessageText = ex2.Message.Substring(p1 + 1)
                    Else
                        MessageText = ex2.Message
                    End If
                    SetStatusMessage(StatusMessageType.Warning, MessageText)
                End Try
            Else
                Dim p1 As Integer = ex.Message.LastIndexOf(":")
                Dim MessageText As String
                If Not p1 = -1 Then
                    MessageText = ex.Message.Substring(p1 + 1)
                Else
                    MessageText = ex.Message
                End If
                SetStatusMessage(StatusMessageType.Warning, MessageText)
            End If
        End Try


    End Sub

    ''' <summary>
    ''' Runs on both select and deselect. The first paper name becomes the default and is placed at
    ''' the top, and the others are sorted. For example, "A4;Letter;Legal" lists A4, Legal, Letter
    ''' with A4 shown. Sorted is turned off before the Insert so the default stays at index 0. If an
    ''' item's id has no entry in PrinterPaperNames, the lookup raises an error.
    ''' </summary>
    Private Sub PrinterList_ItemSelectionChanged(sender As Object, e As System.Windows.Forms.ListViewItemSelectionChangedEventArgs) Handles PrinterList.ItemSelectionChanged
        If Tracing Then MyTrace(TraceLevel.Info)
        Dim PaperNames() As String = Nothing
        Dim DefaultPaperName As String = Nothing
        PaperBox.Items.Clear()
        PaperBox.Text = ""
        PaperBox.Sorted = True

        PaperNames = PrinterPaperNames.Item(e.Item.Tag).Split(";")
        For Each Paper As String In PaperNames
            If DefaultPaperName Is Nothing Then
                DefaultPaperName = Paper
            Else
                PaperBox.Items.Add(Paper)
            End If
        Next
        PaperBox.Sorted = False
        PaperBox.Items.Insert(0, DefaultPaperName)
        PaperBox.Text = DefaultPaperName
        ' LastPrinterName changes only while something is still selected, so deselecting keeps the
        ' previous name.
        If Not PrinterList.SelectedItems.Count = 0 Then
            LastPrinterName = PrinterList.SelectedItems(0).Text
        End If
    End Sub

    Private Sub IncludeLocalBox_Click(sender As Object, e As System.EventArgs) Handles IncludeLocalBox.Click
        If Tracing Then MyTrace(TraceLevel.Info)
        ' A user click reloads the whole list so the include-local filter in PrinterListItem
        ' applies.
        LoadPrinters()
    End Sub

    Private Sub Form_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Move
        ' Stores the position only in the normal window state and after loading. It also stores
        ' the index in Screen.AllScreens of the screen that Screen.FromControl reports for the
        ' form.
        If WindowState = FormWindowState.Normal And Not FormLoad Then
            Main.SystemRegistryKey.SetValue("SubmitWindowTop", Me.Location.Y, RegistryValueKind.DWord)
            Main.SystemRegistryKey.SetValue("SubmitWindowLeft", Me.Location.X, RegistryValueKind.DWord)
            For i As Integer = 0 To Screen.AllScreens.Length - 1
                If Screen.AllScreens(i).DeviceName = Screen.FromControl(Me).DeviceName Then
                    Main.SystemRegistryKey.SetValue("SubmitWindowScreen", i, RegistryValueKind.DWord)
                    Exit For
                End If
            Next
        End If
    End Sub
    Private Sub Form_Resize(sender As Object, e As System.EventArgs) Handles MyBase.Resize
        ' Same rules as Form_Move, but for the window size.
        If WindowState = FormWindowState.Normal And Not FormLoad Then
            Main.SystemRegistryKey.SetValue("SubmitWindowHeight", Me.Height, RegistryValueKind.DWord)
            Main.SystemRegistryKey.SetValue("SubmitWindowWidth", Me.Width, RegistryValueKind.DWord)
            For i As Integer = 0 To Screen.AllScreens.Length - 1
                If Screen.AllScreens(i).DeviceName = Screen.FromControl(Me).DeviceName Then
                    Main.SystemRegistryKey.SetValue("SubmitWindowScreen", i, RegistryValueKind.DWord)
                    Exit For
                End If
            Next
        End If
    End Sub

    Public Delegate Sub _PrinterListClose()
    ''' <summary>
    ''' Lets the reply handler close the form from any thread. Closing runs FormClosing, which saves
    ''' the settings.
    ''' </summary>
    Public Sub PrinterListClose()
        If PrinterList.InvokeRequired Then
            Dim d As New _PrinterListClose(AddressOf PrinterListClose)
            Me.Invoke(d)
        Else
            If Tracing Then MyTrace(TraceLevel.Info)
            Me.Close()
        End If
    End Sub

    Private Sub PrinterContextMenuViewJobs_Click(sender As System.Object, e As System.EventArgs) Handles PrinterContextMenuViewJobs.Click
        If Tracing Then MyTrace(TraceLevel.Info)

        ' The job list form is created once and kept on MainForm. It is filtered to this printer's
        ' Google id with both archive views off, and shown modally.
        If MainForm.JobListForm Is Nothing Then
            MainForm.JobListForm = New JobListForm
        End If
        Dim P As ListViewItem = PrinterList.SelectedItems(0)
        MainForm.JobListForm.PrinterId = "id=" & P.SubItems("googleid").Text
        MainForm.JobListForm.ArchivedDownloadedJobs = False
        MainForm.JobListForm.ArchivedSubmittedJobs = False
        MainForm.JobListForm.ShowDialog()
    End Sub

    Private Sub PrinterContextMenuViewSubmitted_Click(sender As System.Object, e As System.EventArgs) Handles PrinterContextMenuViewSubmitted.Click
        If Tracing Then MyTrace(TraceLevel.Info)

        If MainForm.JobListForm Is Nothing Then
            MainForm.JobListForm = New JobListForm
        End If
        Dim P As ListViewItem = PrinterList.SelectedItems(0)
        MainForm.JobListForm.PrinterId = "id=" & P.SubItems("googleid").Text
        MainForm.JobListForm.ArchivedDownloadedJobs = False
        ' Same as viewing jobs, except the submitted-jobs archive flag is set.
        MainForm.JobListForm.ArchivedSubmittedJobs = True
        MainForm.JobListForm.ShowDialog()
    End Sub

    ''' <summary>
    ''' Keeps at most ten recent paths, newest last. A matching path is moved to the end, and the
    ''' oldest entry at index 0 is dropped once there are eleven.
    ''' </summary>
    Private Sub SaveMRF(ByVal SelectedPrinter As String)
        Dim I As Integer
        Dim FilePath As String = FileListBox.Text
        If Tracing Then MyTrace(TraceLevel.Info, "mrf=" & FilePath & ";mrp=" & SelectedPrinter)

        ' FindStringExact returns the first item equal to the text, ignoring case.
        I = FileListBox.FindStringExact(FilePath)
        If Not I = -1 Then
            FileListBox.Items.RemoveAt(I)
        End If
        FileListBox.Items.Add(FilePath)
        If FileListBox.Items.Count > 10 Then
            FileListBox.Items.RemoveAt(0)
        End If

        ' DeleteSubKey throws if MRF is absent. LoadMRF's CreateSubKey at load makes sure it
        ' exists. The key is then rewritten with values named "0" upward in list order.
        Main.SystemRegistryKey.DeleteSubKey("MRF")
        Dim FileListKey As RegistryKey = Main.SystemRegistryKey.CreateSubKey("MRF")
        For I = 0 To FileListBox.Items.Count - 1
            FileListKey.SetValue(I.ToString(), FileListBox.Items(I), RegistryValueKind.String)
        Next
        FileListKey.Close()

        Main.SystemRegistryKey.SetValue("MRP", SelectedPrinter, RegistryValueKind.String)

    End Sub

    ''' <summary>
    ''' Reads the values named "0" to count-1 in order, with a missing name giving "". CreateSubKey
    ''' opens the key or creates it empty. Selecting the last entry puts the most recent path in the
    ''' box.
    ''' </summary>
    Private Sub LoadMRF()
        If Tracing Then MyTrace(TraceLevel.Info)
        Dim I As Integer
        Dim FileListKey As RegistryKey = Main.SystemRegistryKey.CreateSubKey("MRF")
        Dim Keys As Integer = FileListKey.ValueCount

        If Tracing Then MyTrace(TraceLevel.Info, "keys=" & Keys.ToString)

        For I = 0 To Keys - 1
            FileListBox.Items.Add(FileListKey.GetValue(I.ToString(), ""))
            If Tracing Then MyTrace(I.ToString + "=" + FileListKey.GetValue(I.ToString(), ""))
        Next
        If Not FileListBox.Items.Count = 0 Then
            FileListBox.SelectedItem = FileListBox.Items(FileListBox.Items.Count - 1)
        End If

        FileListKey.Close()
    End Sub

#End Region

End Class
