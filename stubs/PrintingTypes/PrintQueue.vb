' Stand-in for WPF's System.Printing print server and queue types (System.Printing.dll), which
' Mono lacks. Installing a queue and adding a job need the Windows spooler: those calls throw
' NotSupportedException, which the callers catch and report like any other print failure.
Namespace System.Printing

    <Flags>
    Public Enum PrintQueueAttributes
        None = 0
        ScheduleCompletedJobsFirst = &H200
    End Enum

    Public Enum ConflictStatus
        NoConflict = 0
        ConflictResolved = 1
    End Enum

    ''' <summary>
    ''' The print server of this machine.
    ''' </summary>
    Public Class LocalPrintServer

        Public Function GetPrintQueue(ByVal printQueueName As String) As PrintQueue
            Return New PrintQueue(printQueueName)
        End Function

        Public Function InstallPrintQueue(ByVal printQueueName As String, ByVal driverName As String, ByVal portNames As String(), ByVal printProcessorName As String, ByVal printQueueAttributes As PrintQueueAttributes, ByVal printQueueShareName As String, ByVal printQueueComment As String, ByVal printQueueLocation As String, ByVal separatorFile As String, ByVal priority As Integer, ByVal defaultPriority As Integer) As PrintQueue
            Throw New NotSupportedException("Installing the print queue " & printQueueName & " needs the Windows spooler.")
        End Function

        Public Sub Commit()
        End Sub

    End Class

    ''' <summary>
    ''' A print queue by name, with the ticket its jobs use by default.
    ''' </summary>
    Public Class PrintQueue

        Public ReadOnly Property Name As String
        Public Property UserPrintTicket As PrintTicket = New PrintTicket

        Friend Sub New(ByVal printQueueName As String)
            Name = printQueueName
        End Sub

        ''' <summary>
        ''' The settings of deltaPrintTicket win over those of basePrintTicket; there is no
        ''' device to check them against, so there is never a conflict.
        ''' </summary>
        Public Function MergeAndValidatePrintTicket(ByVal basePrintTicket As PrintTicket, ByVal deltaPrintTicket As PrintTicket) As ValidationResult
            Return New ValidationResult(If(deltaPrintTicket, basePrintTicket), ConflictStatus.NoConflict)
        End Function

        Public Function AddJob(ByVal jobName As String, ByVal documentPath As String, ByVal fastCopy As Boolean) As PrintSystemJobInfo
            Throw New NotSupportedException("Printing the XPS document " & documentPath & " to " & Name & " needs the Windows spooler.")
        End Function

        Public Sub Commit()
        End Sub

    End Class

    Public Structure ValidationResult

        Public ReadOnly Property ValidatedPrintTicket As PrintTicket
        Public ReadOnly Property ConflictStatus As ConflictStatus

        Friend Sub New(ByVal ticket As PrintTicket, ByVal status As ConflictStatus)
            ValidatedPrintTicket = ticket
            ConflictStatus = status
        End Sub

    End Structure

    ''' <summary>
    ''' A job in a print queue. AddJob never returns one here.
    ''' </summary>
    Public Class PrintSystemJobInfo

        Public ReadOnly Property NumberOfPages As Integer

    End Class

End Namespace
