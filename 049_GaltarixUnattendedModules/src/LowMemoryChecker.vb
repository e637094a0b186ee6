' Checks whether the process or system is short of memory, and can launch a helper that restarts
' the program after a delay. LowMemoryCheck reads an optional limit through AscentInfo and queries
' Win32 memory counters. It returns True when a query fails, a total is zero or a threshold is
' crossed, and logs each positive result. SpawnRestartProcess builds a ReSpawn.exe command line
' from the delay, then either a net start of this service or this executable and its arguments. It
' starts that command hidden without waiting.
Option Strict On
Option Explicit On
Option Infer On

Imports Galtarix.RENLETEC.Configuration
Imports Galtarix.RENLETEC.Installers
Imports System.Configuration.Install
Imports System.Runtime.InteropServices
Imports System.ServiceProcess
Imports Galtarix.RENLETEC.Error

<ProgId("clsLowMemoryChecker_NET.LowMemoryChecker")> Public Class LowMemoryChecker
    Private Declare Function GetCurrentProcess Lib "kernel32" () As Integer
    Private Declare Function GetProcessMemoryInfo Lib "PSAPI.DLL" (ByVal hProcess As Integer, ByRef lpMemoryCounter As PROCESS_MEMORY_COUNTERS, ByVal Length As Integer) As Integer
    Private Declare Function GlobalMemoryStatusEx Lib "kernel32.dll" (ByRef lpBuffer As MEMORYSTATUSEX) As Integer
    Private Declare Function GetModuleHandle Lib "kernel32" Alias "GetModuleHandleA" (ByVal lpModuleName As String) As Integer
    Private Declare Function GetModuleFileName Lib "kernel32" Alias "GetModuleFileNameA" (ByVal hModule As Integer, ByVal lpFileName As String, ByVal nSize As Integer) As Integer
    Private Structure PROCESS_MEMORY_COUNTERS
        Dim cb As Integer
        Dim PageFaultCount As Integer
        Dim PeakWorkingSetSize As Integer
        Dim WorkingSetSize As Integer
        Dim QuotaPeakPagedPoolUsage As Integer
        Dim QuotaPagedPoolUsage As Integer
        Dim QuotaPeakNonPagedPoolUsage As Integer
        Dim QuotaNonPagedPoolUsage As Integer
        Dim PagefileUsage As Integer
        Dim PeakPagefileUsage As Integer
    End Structure
    Private Structure MEMORYSTATUSEX
        Dim dwLength As Integer
        Dim dwMemoryLoad As Integer
        Dim ullTotalPhys As Long
        Dim ullAvailPhys As Long
        Dim ullTotalPageFile As Long
        Dim ullAvailPageFile As Long
        Dim ullTotalVirtual As Long
        Dim ullAvailVirtual As Long
        Dim ullAvailExtendedVirtual As Long
    End Structure
    Private Const sMemLimitKey As String = "LowMemoryLimit"
    Private g_oAscentInfo As AscentInfo

    ''' <summary>
    ''' Created on first access and reused afterwards.
    ''' </summary>
    Public ReadOnly Property AscentInfo() As AscentInfo
        Get
            If g_oAscentInfo Is Nothing Then g_oAscentInfo = New AscentInfo()
            AscentInfo = g_oAscentInfo
        End Get
    End Property

    Private Function AppRegistry(ByVal strRegValue As String) As String
        AppRegistry = CStr(AscentInfo.GetRegistrySetting(strRegValue, "", False))
    End Function

    Public Function LowMemoryCheck(ByRef oSession As AscentSession) As Boolean
        Dim sMemLimit As String
        Dim LimitPercent As Short
        Dim proc_mem As PROCESS_MEMORY_COUNTERS
        Dim lResult As Integer
        Dim lPercent As Long

        LowMemoryCheck = False
        ' If the registry read raises an error, control lands on MEMLIMIT with sMemLimit still
        ' Nothing. Either way the default of 10 is set first and replaced only by a numeric value,
        ' e.g. "15" gives 15.
        On Error GoTo MEMLIMIT

        sMemLimit = AppRegistry(sMemLimitKey)
MEMLIMIT:
        LimitPercent = 10
        On Error GoTo 0
        If (sMemLimit <> "" And IsNumeric(sMemLimit)) Then LimitPercent = CType(sMemLimit, Short)

        ' A failed query counts as low memory rather than as a pass.
        lResult = GetProcessMemoryInfo(GetCurrentProcess(), proc_mem, Len(proc_mem))
        If lResult = 0 Then
            LowMemoryCheck = True
        Else
            Dim mstat As MEMORYSTATUSEX
            ' The call requires dwLength to hold the structure size before it runs.
            mstat.dwLength = Len(mstat)
            lResult = GlobalMemoryStatusEx(mstat)
            If lResult = 0 Then
                LowMemoryCheck = True
            Else
                ' Zero totals are treated as low memory, which also keeps CalculatePercentage from
                ' dividing by zero.
                If mstat.ullTotalVirtual = 0 Then
                    LowMemoryCheck = True
                Else
                    ' Get the percent of virtual memory this applicaiton is using in the physical memory
                    lPercent = Me.CalculatePercentage(proc_mem.PagefileUsage, mstat.ullTotalVirtual)
                    ' Low once this process's page-file usage passes 80 percent of the total
                    ' virtual address space.
                    If lPercent > 80 Then
                        LowMemoryCheck = True
                    Else
                        lPercent = 0

                        If mstat.ullTotalPageFile = 0 Then
                            LowMemoryCheck = True
                        Else
                            ' Get the percent of page file space available on the system
                            lPercent = Me.CalculatePercentage(mstat.ullAvailPageFile, mstat.ullTotalPageFile)
                            ' Example: 300 available of 4000 gives (30000+50)/4000 = 7.51, which
                            ' rounds to 8. That is below the default 10, so the check reports low
                            ' memory.
                            If lPercent < LimitPercent Then LowMemoryCheck = True
                        End If 'If ullTotalPageFile = 0
                    End If
                End If
            End If
        End If

        If LowMemoryCheck Then
            ' The message goes to the session only when one is passed, but always to the
            ' application log.
            If (oSession IsNot Nothing) Then oSession.LogError(0, My.Resources.Resources.LowMemory)

            My.Application.Log.WriteEntry(My.Resources.Resources.LowMemory)
        End If
    End Function

    Public Sub SpawnRestartProcess()
        Dim sDelay As String
        Dim nDelay As Short
        Dim proc_name As String
        Dim mhandle As Integer
        Dim CFN As Integer, nSize As Short

        ' A failed read leaves sDelay Nothing; that value and any non-numeric one fall back to 120
        ' seconds.
        On Error GoTo DELAY
        sDelay = AppRegistry("RespawnDelay")
DELAY:
        ' From here on, any error jumps to the end, is logged, and no restart process is started.
        On Error GoTo RESPAWN
        If IsNumeric(sDelay) Then
            nDelay = CType(sDelay, Short)
        Else
            nDelay = 120
        End If
        sDelay = CStr(nDelay)
        ' Service example: instance 2 with delay 120 gives ReSpawn.exe 120  net start "<Title>:2".
        ' Instance 0 adds no suffix.
        If ApplicationState.Instance.Service Then
            Dim instanceId As Long = AscentInfo.InstanceID
            Dim suffix As String = ""
            If instanceId > 0 Then
                suffix = ":" & CStr(instanceId)
            End If
            proc_name = AscentInfo.ExePath & "\ReSpawn.exe " & sDelay & "  net start """ & _
                    My.Application.Info.Title & suffix & """"
        Else
            mhandle = GetModuleHandle(CStr(0))
            proc_name = Space(255)
            ' GetModuleFileName fills the 255-character buffer and returns the copied length,
            ' which Left uses to cut off the padding.
            nSize = CShort(GetModuleFileName(mhandle, proc_name, Len(proc_name)))
            proc_name = Left(proc_name, nSize)
            proc_name = AscentInfo.ExePath & "\ReSpawn.exe " & sDelay & " " & proc_name & " " & _
                    Command()
        End If
        ' Started hidden, and Wait False returns at once, leaving the helper running.
        CFN = Shell(proc_name, AppWinStyle.Hide, False)
        Exit Sub
RESPAWN:
        My.Application.Log.WriteEntry(Err.Description, System.Diagnostics.TraceEventType.Error)
    End Sub

    Private Function CalculatePercentage(ByVal lNumerator As Long, ByVal lDenominator As Long) As Long
        ' Adding 50 before dividing shifts the result up by half a percent before the conversion
        ' rounds it to the nearest whole number.
        Return CType((((lNumerator * 100) + 50) / lDenominator), Long)
    End Function
End Class
