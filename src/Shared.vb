' Holds the service and event log names, plus one shared log handle that WriteEventLog writes
' through.
Imports System

Public Module [Shared]
    ''' <summary>
    ''' Must be assigned and given a Source before WriteEventLog is called.
    ''' </summary>
    Public EventLog As Diagnostics.EventLog


    Public Const EventLogSource As String = "DirMon"
    Public Const ServiceName As String = "DirMon Service"

    Public Sub WriteEventLog(ByVal LogMessage As String, _
                             Optional ByVal LogEntryType As Diagnostics.EventLogEntryType = Diagnostics.EventLogEntryType.Information)
        EventLog.WriteEntry(LogMessage, LogEntryType)
    End Sub
End Module
