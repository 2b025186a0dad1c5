' Terminates every running process whose name matches a given executable file name. Kernel32
' Toolhelp declarations and a process entry structure are declared here. EndProcessProc does its
' work through System.Diagnostics.Process lookups and Kill.
Imports System.Security.Cryptography
Imports System.Runtime.InteropServices


Module EndProcess
    ''' <summary>
    ''' These are flag values for CreateToolhelp32Snapshot, which selects what a snapshot captures.
    ''' </summary>
    Const TH32CS_SNAPHEAPLIST = &H1
    Const TH32CS_SNAPPROCESS = 2
    Const TH32CS_SNAPTHREAD = 4
    Const TH32CS_SNAPMODULE = 8
    Const TH32CS_SNAPALL = 15
    Const TH32CS_INHERIT = &H80000000 '稍后可与全局相加，及 附加属性！
    Private Declare Function TerminateProcess Lib "kernel32" (ByVal ApphProcess As Long, ByVal uExitCode As Long) As Long '终止线程（及附属对象如：模块组件等）
    Private Declare Function CreateToolhelp32Snapshot Lib "kernel32" (ByVal lFlags As Long, ByVal lProcessID As Long) As Long '创建线程树，来追踪线程快照。
    Private Declare Function ProcessFirst Lib "kernel32" Alias "Process32First" (ByVal hSnapShot As Long, ByVal uProcess As PROCESSENTRY32) As Long '开始枚举第一个线程
    Private Declare Function ProcessNext Lib "kernel32" Alias "Process32Next" (ByVal hSnapShot As Long, ByVal uProcess As PROCESSENTRY32) As Long '下一线程
    Private Declare Function OpenProcess Lib "kernel32" (ByVal dwDesiredAccess As Long, ByVal blnheritHandle As Long, ByVal dwAppProcessId As Long) As Long
    '以下为枚举引用函数，存放于kernel32一同。
    Private Declare Function Process32First Lib "kernel32" (ByVal hSnapShot As Long, ByVal lppe As PROCESSENTRY32) As Long
    Private Declare Function Process32Next Lib "kernel32" (ByVal hSnapShot As Long, ByVal lppe As PROCESSENTRY32) As Long
    Private Declare Function CloseHandle Lib "kernel32" (ByVal hObject As Long) As Long '以下是清除当前线程（句柄）。

    Private Structure PROCESSENTRY32
        Dim dwSize As Long '整个结构大小
        Dim cntUsage As Long '使用数量
        Dim th32ProcessID As Long '进程ID
        Dim th32DefaultHeapID As Long 'Long
        Dim th32ModuleID As Long 'Long
        Dim cntThreads As Long '包含线程数
        Dim th32ParentProcessID As Long '父进程ID
        Dim pcPriClassBase As Long '相当于基本优先级
        Dim dwFlags As Long 'Long
        Dim szExeFile As String '真实文件名称
    End Structure '进程信息结构

    Public Function EndProcessProc(ByVal ProcessName As String) As Long
        Dim hSnapShot As Long
        Dim ProcStruct As PROCESSENTRY32
        Dim hProcess As Long, Temp As Long
        Dim Process_Name As String
        Process_Name = ProcessName

        ' GetProcessesByName takes names without an extension, so the last four characters are
        ' removed. For example, "notepad.exe" becomes "notepad". A name shorter than four
        ' characters gives Left a negative length, and the call throws.
        Process_Name = Left(Process_Name, Process_Name.Length - 4)
        ' When no process matches, the array is empty and nothing is killed.
        Dim ps() As Process = Process.GetProcessesByName(Process_Name)
        Dim p As Process
        For Each p In ps
            ' Kill throws if the process has already exited or cannot be terminated; Resume Next
            ' goes on to the remaining kills.
            On Error Resume Next
            p.Kill()
        Next

    End Function
End Module
