' Runs a dialog that moves a license between two PCs, each given as a Proxy ID or as a license
' key, where one of them must be this PC. On load it fills in this PC's ID on the side its license
' allows, and it saves the window's position and size to the registry only after loading ends.
' Accept normalises both boxes to Proxy IDs, applies the transfer rules in order and then calls
' the license server; after a success the same button closes the dialog with OK. Option Compare
' Text makes every string comparison here ignore case, including the ID equality checks.
Option Compare Text

Imports System.ComponentModel
Imports Microsoft.Win32

Public Class TransferLicenseForm

  '============================================================================
  'Form Variables
  '============================================================================
  Private FormLoad = True
  ''' <summary>
  ''' Must be assigned by the caller before Accept is clicked, because the transfer checks read its
  ''' printer list.
  ''' </summary>
  Public MainForm As MainForm

  '============================================================================
  'Form Control Events
  '============================================================================
  Private Sub TranferLicenseForm_FormClosed(ByVal sender As System.Object, _
                                            ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
    ' Set back to True so a later showing of the same instance is again protected while it
    ' repositions itself.
    FormLoad = True
  End Sub
  Private Sub TrasnferLicenseForm_KeyUp(ByVal sender As Object, _
                                        ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
    Const HelpFileContextID As String = "122"

    Select Case e.KeyData
      Case Keys.F1
        ' Opens the help file in the application directory at this dialog's topic.
        Help.ShowHelp(Me, My.Application.Info.DirectoryPath + "\Help.chm", HelpNavigator.TopicId, HelpFileContextID)
        e.Handled = True
    End Select

  End Sub
  Private Sub TranserLicenseForm_Load(ByVal sender As System.Object, _
                                      ByVal e As System.EventArgs) Handles MyBase.Load
    If Tracing Then MyTrace(TraceLevel.Info, "", 0)

    ' Uses the same name prefix as the registry values written by the Move and Resize handlers.
    LocateScreen("TransferLicenseWindow", Me)

    ' A licensed PC can only give its license away, so its ID goes in the source box.
    If License = LicenseCode.Pro Or License = LicenseCode.Std Then
      With SourceLabel
        .Text = .Text + " (from THIS PC)"
      End With
      SourceBox.Text = ProxyId
    End If

    ' An unlicensed PC can only receive, so its ID goes in the target box.
    If License = LicenseCode.Free Then
      With TargetLabel
        .Text = .Text + " (from THIS PC)"
      End With
      TargetBox.Text = ProxyId
    End If

    FormLoad = False
    SetStatusMessage(StatusMessageType.Ok, "Ready.")
  End Sub
  Private Sub SettingsForm_Move(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Move
    ' Only normal-state bounds are saved, so minimized or maximized coordinates never overwrite
    ' the restored position.
    If WindowState = FormWindowState.Normal And Not FormLoad Then
      SystemRegistryKey.SetValue("TransferLicenseWindowTop", Me.Location.Y, RegistryValueKind.DWord)
      SystemRegistryKey.SetValue("TransferLicenseWindowLeft", Me.Location.X, RegistryValueKind.DWord)
      ' Stores the index of the screen whose device name matches the form's current screen; if
      ' none matches, no index is written.
      For I = 0 To Screen.AllScreens.Length - 1
        If Screen.AllScreens(I).DeviceName = Screen.FromControl(Me).DeviceName Then
          SystemRegistryKey.SetValue("TransferLicenseWindowScreen", I, RegistryValueKind.DWord)
          Exit For
        End If
      Next
    End If
  End Sub
  Private Sub TrasnferLicenseForm_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
    If WindowState = FormWindowState.Normal And Not FormLoad Then
      SystemRegistryKey.SetValue("TransferLicenseWindowHeight", Me.Height, RegistryValueKind.DWord)
      SystemRegistryKey.SetValue("TransferLicenseWindowWidth", Me.Width, RegistryValueKind.DWord)
      For I = 0 To Screen.AllScreens.Length - 1
        If Screen.AllScreens(I).DeviceName = Screen.FromControl(Me).DeviceName Then
          SystemRegistryKey.SetValue("TransferLicenseWindowScreen", I, RegistryValueKind.DWord)
          Exit For
        End If
      Next
    End If
  End Sub

  '============================================================================
  'User Messaging
  '============================================================================
  Private Enum StatusMessageType
    Clear
    Ok
    Info
    Warning
    [Error]
    Processing
  End Enum
  Private Sub SetStatusMessage(ByVal MessageType As StatusMessageType, ByVal Message As String)
    If Tracing Then MyTrace(TraceLevel.Info, Message, 0)

    Select Case MessageType
      Case StatusMessageType.Info
        StatusMessage.Image = SmallImageList.Images("info")
      Case StatusMessageType.Warning
        StatusMessage.Image = SmallImageList.Images("warning")
      Case StatusMessageType.Error
        StatusMessage.Image = SmallImageList.Images("error")
      Case StatusMessageType.Ok
        StatusMessage.Image = SmallImageList.Images("ok")
      Case StatusMessageType.Processing
        StatusMessage.Image = SmallImageList.Images("gear3")
      Case StatusMessageType.Clear
        StatusMessage.Image = Nothing
    End Select
    StatusMessage.Text = Message
    ' Repaints the status strip at once, which matters when a blocking server call comes next.
    Application.DoEvents()
  End Sub

  '**************************************************************************
  'Request Transfer Button 
  '**************************************************************************
  Private Sub AcceptButton_Click(ByVal sender As System.Object, _
                                 ByVal e As System.EventArgs) Handles MyAcceptButton.Click
    Dim Message As String = ""
    Dim Success As Boolean = False

    If Tracing Then MyTrace(TraceLevel.Info, "", 0)

    ' After a successful transfer the button reads Done, and a second click only closes the
    ' dialog.
    If MyAcceptButton.Text = "Done" Then
      DialogResult = Windows.Forms.DialogResult.OK
      Return
    End If

    ' Runs the Validating handlers below, which reject empty boxes.
    If Not ValidateChildren() Then Return

    ' A 36-character entry is taken as a Proxy ID as it stands; any other length is decrypted as a
    ' license key. Passing the Text property ByRef copies the extracted ID back into the box, so a
    ' key that decrypts to "abc;def" leaves "abc" there.
    If SourceBox.Text.Length <> 36 Then
      If Not ExtractProxyIDFromLicenseKey(SourceBox.Text) Then
        SetError(SourceBox, "Invalid License Key.")
        Return
      End If
    End If

    If TargetBox.Text.Length <> 36 Then
      If Not ExtractProxyIDFromLicenseKey(TargetBox.Text) Then
        SetError(TargetBox, "Invalid License Key.")
        Return
      End If
    End If

    ' Checks run in this order and only the first failure is reported. For example, an unlicensed
    ' PC entered as the source passes the first two checks and stops at the third.
    If SourceBox.Text = TargetBox.Text Then
      SetError(SourceBox, "Source and Target Proxy IDs cannot be the same.")
    ElseIf SourceBox.Text <> ProxyId And TargetBox.Text <> ProxyId Then
      SetError(SourceBox, "One of the Proxy IDs must refer to this PC.")
    ElseIf SourceBox.Text = ProxyId AndAlso License = LicenseCode.Free Then
      SetError(SourceBox, "This PC is not licensed. It cannot be the source of a transfer.")
    ElseIf SourceBox.Text = ProxyId And MainForm.PrinterList.CheckedItems.Count <> 0 Then
      SetError(SourceBox, "This PC has printers registered with GCP. Unregister those printers.")
    ElseIf TargetBox.Text = ProxyId AndAlso License <> LicenseCode.Free Then
      SetError(TargetBox, "This PC is licensed. It cannot be the target of a transfer.")
    Else
      ' Shown before the server call because that call blocks the UI thread.
      SetStatusMessage(StatusMessageType.Processing, "Waiting for License Server...")
      If RequestLicenseTransfer(SourceBox.Text, TargetBox.Text, Message) Then
        SetStatusMessage(StatusMessageType.Ok, Message)
        MyAcceptButton.Text = "Done"
        ' Cancel is disabled so that the only way out after a completed transfer is Done, which
        ' returns OK.
        MyCancelButton.Enabled = False
      Else
        SetStatusMessage(StatusMessageType.Error, Message)
      End If
    End If

  End Sub

  '**************************************************************************
  'Takes a License Key and Extracts the Proxy ID
  '**************************************************************************
  Private Function ExtractProxyIDFromLicenseKey(ByRef LicenseKey As String) As Boolean
    Dim Key() As String

    If Tracing Then MyTrace(TraceLevel.Info, LicenseKey, 0)

    ' A decrypted key must hold at least two semicolon-separated fields, and the first is the
    ' Proxy ID. Text without a semicolon splits into one field and is rejected.
    Key = DecryptString(LicenseKey).Split(";")
    If Key.Length > 1 Then
      LicenseKey = Key(0)
      Return True
    End If

    Return False

  End Function


  '**************************************************************************
  'Cancel Button
  '**************************************************************************
  Private Sub CancelButton_Click(ByVal sender As System.Object, _
                                 ByVal e As System.EventArgs) Handles MyCancelButton.Click
    If Tracing Then MyTrace(TraceLevel.Info, "", 0)
    DialogResult = Windows.Forms.DialogResult.Cancel
  End Sub

  '**************************************************************************
  'Error Providers
  '**************************************************************************
  Private Sub SetError(ByVal Control As Object, ByVal Message As String)
    ' Control is late-bound, so it must be a text box that offers Select and Text. The message is
    ' read back from the provider and shown in the status bar, and all of the box's text is
    ' selected for retyping.
    ErrorProvider.SetError(Control, Message)
    SetStatusMessage(StatusMessageType.Error, ErrorProvider.GetError(Control))
    Control.Select(0, Control.text.Length)
  End Sub
  Private Sub ClearError(ByVal Control As Control)
    ' A non-zero length converts to True. The status bar is cleared only when this box had an
    ' error, so unrelated status messages survive.
    If ErrorProvider.GetError(Control).Length Then
      ErrorProvider.SetError(Control, "")
      SetStatusMessage(StatusMessageType.Clear, "")
    End If
  End Sub
  Private Sub TargetBox_Validated(ByVal sender As Object, _
                                  ByVal e As System.EventArgs) Handles TargetBox.Validated
    ClearError(sender)
  End Sub
  Private Sub TargetBox_Validating(ByVal sender As Object, _
                                   ByVal e As System.ComponentModel.CancelEventArgs) Handles TargetBox.Validating
    If TargetBox.Text.Length = 0 Then
      SetError(sender, "Missing Target Proxy ID or License Key.")
      ' Cancelling keeps the focus in the box and makes ValidateChildren return False.
      e.Cancel = True
    End If
  End Sub
  Private Sub SourceBox_Validated(ByVal sender As Object, _
                                  ByVal e As System.EventArgs) Handles SourceBox.Validated
    ClearError(sender)
  End Sub
  Private Sub SourceBox_Validating(ByVal sender As Object, _
                                   ByVal e As System.ComponentModel.CancelEventArgs) Handles SourceBox.Validating
    If SourceBox.Text.Length = 0 Then
      SetError(sender, "Missing Source Proxy ID or License Key.")
      e.Cancel = True
    End If
  End Sub

End Class
