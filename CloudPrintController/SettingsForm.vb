' Declares the designer-side part of a Windows Forms settings dialog: the constructor builds its
' controls through InitializeComponent, and Dispose releases the designer's component container
' before the base form. The WithEvents fields expose the SMTP, notification, printing and sound
' controls to the class's event handlers, and the private fields at the end hold state kept by the
' form itself. Option Compare Text makes = and Like on strings in this file case-insensitive, so
' "SMTP" = "smtp" is True.
Option Compare Text

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class SettingsForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' InitializeComponent must run before any code touches the control fields below, because they
    ''' start as Nothing.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally makes sure the base form is disposed even if releasing components throws; when
        ' disposing is False, the finalizer path, managed components are left alone.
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

    ''' <summary>
    ''' With WithEvents, assigning a control here attaches any Handles-clause handlers, and
    ''' reassigning moves them to the new control.
    ''' </summary>
    Friend WithEvents Label15 As Label
    Friend WithEvents MaxResolutionBox As TextBox
    Friend WithEvents SMTPTab As TabPage
    Friend WithEvents Label17 As Label
    Friend WithEvents SmtpPortBox As TextBox
    Friend WithEvents Label16 As Label
    Friend WithEvents SmtpServerBox As TextBox
    Friend WithEvents Label20 As Label
    Friend WithEvents SmtpLoginBox As TextBox
    Friend WithEvents Label18 As Label
    Friend WithEvents TextBox1 As TextBox
    Friend WithEvents Label19 As Label
    Friend WithEvents TextBox2 As TextBox
    Friend WithEvents Label24 As Label
    Friend WithEvents SmtpPasswordBox As TextBox
    Friend WithEvents Label21 As Label
    Friend WithEvents TextBox4 As TextBox
    Friend WithEvents Label22 As Label
    Friend WithEvents TextBox5 As TextBox
    Friend WithEvents Label23 As Label
    Friend WithEvents TextBox6 As TextBox
    Friend WithEvents SmtpSSLBox As CheckBox
    Friend WithEvents Label27 As Label
    Friend WithEvents SmtpSubjectBox As TextBox
    Friend WithEvents Label26 As Label
    Friend WithEvents SmtpFromBox As TextBox
    Friend WithEvents Label25 As Label
    Friend WithEvents SmtpSenderBox As TextBox
    Friend WithEvents SmtpEnableBox As CheckBox
    Friend WithEvents PrintLowPriorityBox As CheckBox
    Friend WithEvents SubmitLowPriorityBox As CheckBox
    Friend WithEvents AcceptXPSBox As CheckBox
    Friend WithEvents QuietTimesButton As Button
    Friend WithEvents AudioNotificationBox As CheckBox
    Friend WithEvents SoundFileBox As TextBox
    Friend WithEvents SoundfileBrowseButton As Button
    Friend WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Label28 As Label
    Friend WithEvents NotificationRepeatBox As NumericUpDown
    Friend WithEvents Label29 As Label
    Friend WithEvents NotificationIntervalBox As NumericUpDown
    Friend WithEvents ConfirmAdminRestartBox As CheckBox
    Friend WithEvents Label30 As Label
    Friend WithEvents MonoChromeThresholdBox As TextBox
    Friend WithEvents JobTrackingNotifyBox As CheckBox
    ''' <summary>
    ''' Starts as True; it has no As clause, so under Option Strict Off it is typed Object.
    ''' </summary>
    Private FormLoad = True
    ''' <summary>
    ''' Dim at class level declares Private fields, visible only inside SettingsForm and its other
    ''' partial parts.
    ''' </summary>
    Dim LocalQuietPeriods As String
    Dim LocalQuietPeriodAction As Integer
    Dim LocalBlackListedUsersAction As Integer
    ''' <summary>
    ''' The array starts as Nothing, not empty, so check for Nothing before reading its Length.
    ''' </summary>
    Dim LocalBlackListedUsers() As String
End Class
