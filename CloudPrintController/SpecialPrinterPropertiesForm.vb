Option Compare Text
Option Explicit On

Imports Microsoft.Win32
Imports System.Text.RegularExpressions

Partial Public Class SpecialPrinterPropertiesForm

    '' Form Globals.
    Dim FormLoad = True
    Public PrinterName
    Dim PrinterRegistryKey As RegistryKey   'printer registry key
    Dim Enabled As Boolean
    Friend PrinterType As Main.PrinterTypes    'printer type (email etc)

    '' Form Enumerations.
    Private Enum StatusMessageType
        Clear = 0
        Ok = 1
        Info = 2
        Warning = 3
        [Error] = 4
        Processing = 5
    End Enum

    '' Form Events.

    Private Sub SpecialPrinterPropertiesForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        '' Treat Closure the same as initial form load.
        FormLoad = True

        '' Release the printer key; the next load opens it again. On OK AcceptButton_Click saves
        '' to it and then releases it.
        If DialogResult <> DialogResult.OK AndAlso PrinterRegistryKey IsNot Nothing Then PrinterRegistryKey.Close()

    End Sub

    Private Sub SpecialPrinterPropertiesForm_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp

        '' Process Key Event.
        If e.KeyData = Keys.F1 Then
            '' HELP key, show form specific help.

            Dim Topic As String
            ' Any tab without its own topic falls back to the basic properties topic.
            Select Case TabControl.SelectedTab.Name
                Case "BasicTab"
                    Topic = "120"
                Case "EmailTab"
                    Topic = "121"
                Case Else
                    Topic = "120"
            End Select
            ' Help.chm is looked up in the application's own folder.
            Help.ShowHelp(Me, My.Application.Info.DirectoryPath & "\Help.chm", HelpNavigator.TopicId, Topic)
            e.Handled = True ' Set KeyPressEventArgs to True to prevent further processing...
        End If

    End Sub

    ''' <summary>
    ''' PrinterName and PrinterType must be set before the form is shown. A PrinterName with no
    ''' subkey under PrintersRegistryKey leaves PrinterRegistryKey as Nothing.
    ''' </summary>
    Private Sub SpecialPrinterPropertiesForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If Tracing Then MyTrace(TraceLevel.Info, PrinterName, 0)

        '' Position Form.
        LocateScreen("SppWindow", Me)

        '' Reset Form Load Flag.
        FormLoad = False

        '' Get Printer Registry Key.
        PrinterRegistryKey = PrintersRegistryKey.OpenSubKey(PrinterName, True)
        ' A missing value falls back to False. The result decides whether the printer name may be
        ' edited.
        Enabled = PrinterRegistryKey.GetValue("Enabled", False)

        '' Initialize Tabs.
        '' Initialize Basic Tab.
        InitializeBasicTab()

        If PrinterType = PrinterTypes.Email Then
            '' Initialize Email Tab.
            InitializeEmailTab()
        Else
            '' Remove Email Tab.
            TabControl.TabPages.Remove(TabControl.TabPages(1))
        End If

        '' Set form status and return.
        SetStatusMessage(StatusMessageType.Ok, "Ready.")

    End Sub

    Private Sub SpecialPrinterPropertiesForm_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Move

        '' Save Window Location.
        If WindowState = FormWindowState.Normal And Not FormLoad Then
            SystemRegistryKey.SetValue("SppWindowTop", Me.Location.Y, RegistryValueKind.DWord)
            SystemRegistryKey.SetValue("SppWindowLeft", Me.Location.X, RegistryValueKind.DWord)
            ' Determine which monitor window is currently displayed on.
            For i = 0 To Screen.AllScreens.Length - 1
                ' The screen is stored as its index in Screen.AllScreens, so the saved value
                ' points at a different monitor if the screen list changes.
                If Screen.AllScreens(i).DeviceName = Screen.FromControl(Me).DeviceName Then
                    SystemRegistryKey.SetValue("SppWindowScreen", i, RegistryValueKind.DWord)
                    Exit For
                End If
            Next i
        End If

    End Sub

    Private Sub SpecialPrinterPropertiesForm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        '' Save Window Size.
        If WindowState = FormWindowState.Normal And Not FormLoad Then
            SystemRegistryKey.SetValue("SppWindowHeight", Me.Height, RegistryValueKind.DWord)
            SystemRegistryKey.SetValue("SppWindowWidth", Me.Width, RegistryValueKind.DWord)
            ' Determine which monitor window is currently displayed on.
            For i = 0 To Screen.AllScreens.Length - 1
                If Screen.AllScreens(i).DeviceName = Screen.FromControl(Me).DeviceName Then
                    SystemRegistryKey.SetValue("SppWindowScreen", i, RegistryValueKind.DWord)
                    Exit For
                End If
            Next i
        End If

    End Sub

    '' Form Status Methods.

    Private Sub SetStatusMessage(ByVal MessageType As StatusMessageType, ByVal Message As String)

        If Tracing Then MyTrace(TraceLevel.Info, Message, 0)

        '' Set the image & text for the form status message.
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

    End Sub

    '' Form Button Events.

    Private Sub AcceptButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyAcceptButton.Click

        If Tracing Then MyTrace(TraceLevel.Info, "", 0)

        '' Save changes to Basic Tab.
        SaveBasicTab()

        ' SaveBasicTab must run first. A rename swaps PrinterRegistryKey to the new key, so the
        ' recipients land there and not on the deleted one.
        If PrinterType = PrinterTypes.Email Then
            '' Save changes to Email Tab.
            SaveEmailTab()
        End If
        PrinterRegistryKey.Close()

    End Sub

    ''' <summary>
    ''' Closing needs no code here. DialogResult Cancel closes the form, and CausesValidation False
    ''' lets it close while a field still shows an error.
    ''' </summary>
    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyCancelButton.Click

        If Tracing Then MyTrace(TraceLevel.Info, "", 0)

    End Sub

    '' Form Validation Methods.

    Private Sub SetError(ByVal Control As Object, ByVal Message As String)

        '' Set error.
        ErrorProvider.SetError(Control, Message)

        '' set error message as form status.
        SetStatusMessage(StatusMessageType.Error, ErrorProvider.GetError(Control))

        '' Select and scroll to position of first error encountered.
        Control.Select(0, Control.Text.Length)

    End Sub

    ''' <summary>
    ''' The status text and image are cleared too, so a status set before the error does not come
    ''' back.
    ''' </summary>
    Private Sub ClearError(ByVal Control)

        '' Clear the error.
        ErrorProvider.SetError(Control, "")

        '' Clear form error message.  No need to reset the text or image here.
        SetStatusMessage(StatusMessageType.Clear, "")

    End Sub

    '' Form Subroutines.

    Private Function CopyPrinterKey(ByVal SourceKey As String, ByVal TargetKey As String) As RegistryKey
        Dim sKey As RegistryKey

        If Tracing Then MyTrace(TraceLevel.Info, SourceKey & "->" & TargetKey, 0)

        sKey = PrintersRegistryKey.OpenSubKey(SourceKey, True)
        ' Only the values directly under the source key are copied. DeleteSubKeyTree then removes
        ' the source with all its subkeys, so any subkeys are lost on rename. The copy must finish
        ' before the delete, and the source handle is closed before it.
        CopyPrinterKey = PrintersRegistryKey.CreateSubKey(TargetKey)
        For Each i In sKey.GetValueNames
            Dim tValue = sKey.GetValue(i)
            CopyPrinterKey.SetValue(i, tValue)
        Next
        sKey.Close()
        PrintersRegistryKey.DeleteSubKeyTree(SourceKey)

    End Function

    Private Function CheckDuplicatePrinter(ByVal PrinterName As String) As Boolean

        If Tracing Then MyTrace(TraceLevel.Info, PrinterName, 0)

        For Each i In PrintersRegistryKey.GetSubKeyNames
            ' This comparison ignores case too, so "PRINTER1" counts as a duplicate of an existing
            ' "printer1".
            If PrinterName = i Then
                Return True
            End If
        Next
        Return False

    End Function

    '' Form Field Methods.

    Private Sub PrinterNameBox_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles PrinterNameBox.Validated

        ClearError(sender)

    End Sub

    Private Sub PrinterNameBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles PrinterNameBox.Validating

        If Tracing Then MyTrace(TraceLevel.Info, "", 0)

        '' Check for required.
        If PrinterNameBox.Text.Length = 0 Then
            ' Each failed check calls SetError again, so the message from the last failing check
            ' is the one shown.
            SetError(sender, "Printer Name Required.")
            e.Cancel = True
        End If

        ' Under Option Compare Text these comparisons ignore case. Changing only case, such as
        ' "Printer1" to "printer1", counts as unchanged, so it passes validation and SaveBasicTab
        ' does not rename the key.
        If PrinterNameBox.Text <> PrinterName AndAlso Enabled Then
            SetError(sender, "Cannot Change while Printer is Registered with Google.")
            e.Cancel = True
        End If

        If PrinterNameBox.Text <> PrinterName AndAlso CheckDuplicatePrinter(PrinterNameBox.Text) Then
            SetError(sender, "Printer Name Already Exists.")
            e.Cancel = True
        End If

    End Sub

    Private Sub DisplayNameBox_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles DisplayNameBox.Validated

        ClearError(sender)

    End Sub

    Private Sub DisplayNameBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles DisplayNameBox.Validating

        If Tracing Then MyTrace(TraceLevel.Info, "", 0)

    End Sub

    Private Sub EmaiRecipientsBox_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles EmailRecipientsBox.Validated

        ClearError(sender)

    End Sub

    Private Sub EmailRecipientsBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles EmailRecipientsBox.Validating

        If Tracing Then MyTrace(TraceLevel.Info, sender.text, 0)

        '' Perform Check for Recipients.
        If EmailRecipientsBox.Text.Length = 0 Then
            SetError(sender, "At least one Recipient required.")
            e.Cancel = True
        End If

        '' Check for Valid Email Address.
        Dim EmailAddresses() As String = EmailRecipientsBox.Text.Split(",")
        For Each i As String In EmailAddresses
            '' http://www.codeproject.com/KB/cpp/EmailValidation.aspx
            Dim Regex As Regex = New Regex("^([a-zA-Z0-9_\-\.]+)@((\[[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\.)|(([a-zA-Z0-9\-]+\.)+))([a-zA-Z]{2,4}|[0-9]{1,3})(\]?)$")
            If Regex.IsMatch(i) = False Then
                SetError(sender, "Invalid Email Address: " & i & ".")
                e.Cancel = True
            End If
        Next

    End Sub

    Private Sub InitializeBasicTab()

        If Tracing Then MyTrace(TraceLevel.Info, "", 0)

        '' Fill Printer Name.
        PrinterNameBox.Text = PrinterName

        '' Fill Display Name.
        DisplayNameBox.Text = PrinterRegistryKey.GetValue("DisplayName", "")
        DisplayNameBox.Tag = DisplayNameBox.Text

        '' Fill Description.
        DescriptionBox.Text = PrinterRegistryKey.GetValue("Description", "")

        '' Fill Location.
        LocationBox.Text = PrinterRegistryKey.GetValue("Location", "")

    End Sub

    ''' <summary>
    ''' Values are written to the current key before any rename, so CopyPrinterKey carries the new
    ''' display name, description and location over to the renamed key.
    ''' </summary>
    Private Sub SaveBasicTab()

        If Tracing Then MyTrace(TraceLevel.Info, "", 0)

        '' Save Display Name.
        PrinterRegistryKey.SetValue("DisplayName", DisplayNameBox.Text)

        '' Save Description.
        PrinterRegistryKey.SetValue("Description", DescriptionBox.Text)

        '' Save Location.
        PrinterRegistryKey.SetValue("Location", LocationBox.Text)

        '' Save Printer Name.
        If PrinterNameBox.Text <> PrinterName Then
            '' Copy printer details and delete old key.
            PrinterRegistryKey.Close()
            PrinterRegistryKey = CopyPrinterKey(PrinterName, PrinterNameBox.Text)
        End If

    End Sub

    Private Sub InitializeEmailTab()

        If Tracing Then MyTrace(TraceLevel.Info, "", 0)

        '' Fill Email Tab Text Boxes.
        EmailRecipientsBox.Text = PrinterRegistryKey.GetValue("Recipients", "")

    End Sub

    Private Sub SaveEmailTab()

        If Tracing Then MyTrace(TraceLevel.Info, "", 0)

        '' Save Email Recipients.
        PrinterRegistryKey.SetValue("Recipients", EmailRecipientsBox.Text)

    End Sub

End Class
