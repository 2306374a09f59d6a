' Builds trace lines tagged with thread id, working set in kilobytes, time and calling method, and
' writes them through Trace when the level passes the shared switch. The ParamArray overload
' formats its message and then calls the optional-parameter overload, which is why GetMethodName
' skips one extra MyTrace frame.
Option Compare Text

Friend Module Util

  ''' <summary>
  ''' The default value 0 is TraceLevel.Off, so nothing is written until the switch's Level is
  ''' raised.
  ''' </summary>
  Friend _TraceFlag As New System.Diagnostics.TraceSwitch("", "", 0)

  Function GetMethodName() As String
    Dim sStartName As String = "SpoolfileReader."
    Dim sStack As String = System.Environment.StackTrace
    Dim Pos1 As Integer = sStack.IndexOf(sStartName)
    ' The first two matches are GetMethodName and MyTrace, so the third is the caller, returned as
    ' "Class.Name"; a trace through the overload with parameters has one MyTrace frame more.
    Pos1 = sStack.IndexOf(sStartName, Pos1 + 1)
    Pos1 = sStack.IndexOf(sStartName, Pos1 + 1)
    If sStack.Substring(Pos1).StartsWith(sStartName & "Util.MyTrace") Then Pos1 = sStack.IndexOf(sStartName, Pos1 + 1)
    Pos1 += sStartName.Length
    Dim Pos2 As Integer = sStack.IndexOf("(", Pos1)
    Return sStack.Substring(Pos1, Pos2 - Pos1)
  End Function

  Public Sub MyTrace(Optional ByVal Level As System.Diagnostics.TraceLevel = TraceLevel.Info, Optional Info As String = "")
    ' Levels run from Off (0) to Verbose (4), so a message passes only when its level is at or
    ' below the switch level.
    If Level = TraceLevel.Off OrElse Level > _TraceFlag.Level Then Exit Sub
    ' A nonzero Length counts as True, so only non-empty info is wrapped in parentheses.
    If Info.Length Then Info = "(" & Info & ")"
    Dim Message As String = "<" & Threading.Thread.CurrentThread.ManagedThreadId.ToString & "-" & (My.Application.Info.WorkingSet / 1024).ToString & ">" & Format(Now, "HH:mm:ss") & ": " & GetMethodName() & Info
    Trace.WriteLine(Message)
    Trace.Flush()
  End Sub

  Public Sub MyTrace(ByVal Level As System.Diagnostics.TraceLevel, ByVal Message As String, ByVal ParamArray Parameters() As String)
    ' With no parameters, String.Format is skipped, so braces in Message stay literal.
    If Parameters.Length Then
      MyTrace(Level, String.Format(Message, Parameters))
    Else
      MyTrace(Level, Message)
    End If
  End Sub

End Module
