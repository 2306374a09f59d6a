' Models job-state and device-description data for a cloud print service and turns it into JSON
' and debug text. PrintJobStateDiff maps a local job status, numeric error code and message onto a
' CloudJobState, which holds a state name plus one optional field for each kind of cause. Each
' ToString builds a multi-line dump that nests the ToString output of its children. The two toJson
' methods serialize with Newtonsoft.Json, indenting only when tracing is on. Option Compare Text
' makes the = string comparisons here case-insensitive, including the state checks in Description.
Option Compare Text

Imports Newtonsoft.Json

Namespace GoogleCloudPrint.DeviceDescription

    Public Class PrintJobState

        Public version As String = "1.0"
        Public delivery_attempts As Integer
        Public pages_printed As Integer
        Public state As CloudJobState

        ''' <summary>
        ''' Calls state.ToString directly, so state must be set before this is used.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim S = vbCrLf
            S &= "   version:" & version & vbCrLf
            S &= "  delivatt:" & delivery_attempts.ToString & vbCrLf
            S &= "  pagesprt:" & pages_printed.ToString & vbCrLf
            S &= "     state>" & state.ToString
            Return S
        End Function

    End Class

    ''' <summary>
    ''' Stores the state as the enum member's name rather than the enum value, so type can be
    ''' compared with and replaced by plain strings.
    ''' </summary>
    Public Class CloudJobState

        Public Enum JobStateType
            DRAFT
            HELD
            QUEUED
            IN_PROGRESS
            STOPPED
            DONE
            ABORTED
        End Enum

        Public type As String
        Public service_action_cause As ServiceActionCause
        Public user_action_cause As UserActionCause
        Public device_action_cause As DeviceActionCause
        Public device_state_cause As DeviceStateCause

        ''' <summary>
        ''' With no argument the state starts as "HELD".
        ''' </summary>
        Sub New(Optional state As JobStateType = JobStateType.HELD)
            type = state.ToString
        End Sub

        Public Overrides Function ToString() As String
            Dim S = vbCrLf
            S &= "         type:" & type.ToString & vbCrLf
            ' Only causes that are set are printed, so a plain QUEUED state dumps just its type
            ' line.
            If Not user_action_cause Is Nothing Then S &= "    usraction:" & user_action_cause.ToString
            If Not service_action_cause Is Nothing Then S &= "    svcaction:" & service_action_cause.ToString
            If Not device_action_cause Is Nothing Then S &= "    devaction:" & device_action_cause.ToString
            If Not device_state_cause Is Nothing Then S &= "     devstate:" & device_state_cause.ToString
            Return S
        End Function

        ''' <summary>
        ''' Returns an empty string unless the state is ABORTED or STOPPED. The user cause is
        ''' appended, but each later cause overwrites S, so the last one set wins. For example, an
        ''' ABORTED state with user CANCELLED and device PRINT_FAILURE gives "Device:
        ''' PRINT_FAILURE".
        ''' </summary>
        Public Function Description() As String
            Dim S As String = ""
            If type = JobStateType.ABORTED.ToString Or type = JobStateType.STOPPED.ToString Then
                If user_action_cause IsNot Nothing Then
                    S &= "User: " & user_action_cause.action_code.ToString
                End If
                If service_action_cause IsNot Nothing Then
                    S = "GCP: " & service_action_cause.error_code.ToString
                End If
                If device_action_cause IsNot Nothing Then
                    S = "Device: " & device_action_cause.error_code.ToString
                End If
                If device_state_cause IsNot Nothing Then
                    S = "Device: " & device_state_cause.error_code.ToString
                End If
            End If
            Return S
        End Function

    End Class

    Public Class ServiceActionCause

        ''' <summary>
        ''' Members without a value continue from the one before: FETCH_DOCUMENT_NOT_FOUND is 5, and
        ''' REMOTE_JOB_ERROR through REMOTE_JOB_ABORTED are 8 to 10. With OTHER at 100, every member
        ''' ends up with a distinct value.
        ''' </summary>
        Public Enum ErrorCode
            COMMUNICATION_WITH_DEVICE_ERROR
            CONVERSION_ERROR
            CONVERSION_FILE_TOO_BIG
            CONVERSION_UNSUPPORTED_CONTENT_TYPE
            DELIVERY_FAILURE = 11
            EXPIRATION = 14
            FETCH_DOCUMENT_FORBIDDEN = 4
            FETCH_DOCUMENT_NOT_FOUND
            GOOGLE_DRIVE_QUOTA = 15
            INCONSISTENT_JOB = 6
            INCONSISTENT_PRINTER = 13
            PRINTER_DELETED = 12
            REMOTE_JOB_NO_LONGER_EXISTS = 7
            REMOTE_JOB_ERROR
            REMOTE_JOB_TIMEOUT
            REMOTE_JOB_ABORTED
            OTHER = 100
        End Enum

        Public error_code As ErrorCode

        Sub New(Cause As ErrorCode)
            error_code = Cause
        End Sub

        Public Overrides Function ToString() As String
            Dim S = vbCrLf
            S &= "       errorcode:" & error_code.ToString & vbCrLf
            Return S
        End Function

    End Class

    Public Class DeviceActionCause

        Public Enum ErrorCode
            DOWNLOAD_FAILURE
            INVALID_TICKET
            PRINT_FAILURE
            ''' <summary>
            ''' OTHER is 100, apart from the implicit 0 to 2 used by the first three members.
            ''' </summary>
            OTHER = 100
        End Enum

        Public error_code As ErrorCode

        Sub New(Cause As ErrorCode)
            error_code = Cause
        End Sub

        Public Overrides Function ToString() As String
            Dim S = vbCrLf
            S &= "       errorcode:" & error_code.ToString & vbCrLf
            Return S
        End Function

    End Class

    Public Class DeviceStateCause

        Public Enum ErrorCode
            INPUT_TRAY
            MARKER
            MEDIA_PATH
            MEDIA_SIZE
            MEDIA_TYPE
            OTHER = 100
        End Enum

        Public error_code As ErrorCode

        Sub New(Cause As ErrorCode)
            error_code = Cause
        End Sub

        Public Overrides Function ToString() As String
            Dim S = vbCrLf
            S &= "       errorcode:" & error_code.ToString & vbCrLf
            Return S
        End Function

    End Class

    Public Class UserActionCause

        Public Enum ActionCode
            CANCELLED
            PAUSED
            OTHER = 100
        End Enum

        Public action_code As ActionCode

        Sub New(Cause As ActionCode)
            action_code = Cause
        End Sub

        Public Overrides Function ToString() As String
            Dim S = vbCrLf
            S &= "      actioncode:" & action_code.ToString & vbCrLf
            Return S
        End Function

    End Class

    ''' <summary>
    ''' Carries only the fields that change on a job update: pages printed and the state.
    ''' </summary>
    Public Class PrintJobStateDiff

        Public pages_printed As Integer
        Public state As CloudJobState

        Public Overrides Function ToString() As String
            Dim S = vbCrLf
            S &= "  pagesprt:" & pages_printed.ToString & vbCrLf
            S &= "     state>" & state.ToString
            Return S
        End Function

        ''' <summary>
        ''' Produces compact JSON when tracing is off and indented JSON otherwise, so logs are
        ''' readable while debugging.
        ''' </summary>
        Public Function toJson() As String
            If Util.TraceFlag.Level = TraceLevel.Off Then
                Return JsonConvert.SerializeObject(Me, Formatting.None, Interfaces.JsonSettings)
            Else
                Return JsonConvert.SerializeObject(Me, Formatting.Indented, Interfaces.JsonSettings)
            End If
        End Function

        ''' <summary>
        ''' PagesPrinted is copied as is. The state starts as HELD, so any JobStatus not matched
        ''' below is reported as HELD with no cause.
        ''' </summary>
        Public Sub New(JobStatus As Job.JobStatusType, Optional ErrorCode As Integer = 0, Optional Message As String = "", Optional PagesPrinted As Integer = 0)

            pages_printed = PagesPrinted
            state = New CloudJobState(CloudJobState.JobStateType.HELD)

            Select Case JobStatus
                Case Job.JobStatusType.cjsQUEUED
                    state.type = CloudJobState.JobStateType.QUEUED.ToString
                Case Job.JobStatusType.cjsPROCESSING
                    state.type = CloudJobState.JobStateType.IN_PROGRESS.ToString
                ' A retrying job is reported as STOPPED with a user PAUSED cause, so Description
                ' yields "User: PAUSED".
                Case Job.JobStatusType.cjsRETRY
                    state.type = CloudJobState.JobStateType.STOPPED.ToString
                    state.user_action_cause = New UserActionCause(UserActionCause.ActionCode.PAUSED)
                Case Job.JobStatusType.cjsCOMPLETED
                    state.type = CloudJobState.JobStateType.DONE.ToString
                Case Job.JobStatusType.cjsERROR
                    state.type = CloudJobState.JobStateType.ABORTED.ToString
                    ' ErrorCode 1 with a message such as "Job Cancelled by user" gives user
                    ' CANCELLED. The search ignores case. The same code without that word gives
                    ' user OTHER.
                    If ErrorCode = 1 Then 'cancelled
                        If Message.IndexOf("cancelled", StringComparison.InvariantCultureIgnoreCase) <> -1 Then
                            state.user_action_cause = New UserActionCause(UserActionCause.ActionCode.CANCELLED)
                        Else
                            state.user_action_cause = New UserActionCause(UserActionCause.ActionCode.OTHER)
                        End If
                    ElseIf ErrorCode = 2 Then 'processing failed
                        ' ErrorCode 2 maps to device PRINT_FAILURE. Any other code, including the
                        ' default 0, falls to device OTHER.
                        state.device_action_cause = New DeviceActionCause(DeviceActionCause.ErrorCode.PRINT_FAILURE)
                    Else
                        state.device_action_cause = New DeviceActionCause(DeviceActionCause.ErrorCode.OTHER)
                    End If
            End Select
        End Sub

    End Class

    Public Class CloudDeviceDescription

        Public version As String = "1.0"
        ''' <summary>
        ''' The printer section is created with the object, so ToString and toJson never see it
        ''' unset.
        ''' </summary>
        Public printer As New PrinterDescriptionSection


        Public Overrides Function ToString() As String
            Dim S = vbCrLf & "---- Cloud Device Description ----------" & vbCrLf
            S &= "   version:" & version & vbCrLf
            S &= "   printer>" & printer.ToString
            Return S
        End Function

        ''' <summary>
        ''' Serializes the same way as PrintJobStateDiff.toJson, then edits the resulting text.
        ''' </summary>
        Public Function toJson() As String

            Dim S As String
            If Util.TraceFlag.Level = TraceLevel.Off Then
                S = JsonConvert.SerializeObject(Me, Formatting.None, Interfaces.JsonSettings)
            Else
                S = JsonConvert.SerializeObject(Me, Formatting.Indented, Interfaces.JsonSettings)
            End If

            ' These are plain text replacements on the whole JSON string, turning the sequences {"
            ' name and h eight into {"name and height wherever they appear.
            S = S.Replace("{"" name", "{""name")
            S = S.Replace("h eight", "height")
            Return S

        End Function


        Sub New()

        End Sub
    End Class

End Namespace
