Option Strict Off
Option Explicit On 

Imports System.Runtime.InteropServices

''' <summary>
''' Declares Win32 calls for a window's screen rectangle and for Windows Help, plus a help command
''' constant and a shared late-bound object.
''' </summary>
Module modDxfExport
    ''' <summary>
    ''' Sequential layout keeps the fields in the left, top, right, bottom order that GetWindowRect
    ''' writes.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> Public Structure RectType
        Public iLeft As Integer
        Public iTop As Integer
        Public iright As Integer
        Public ibottom As Integer
    End Structure
    Public Declare Function GetWindowRect Lib "user32" (ByVal hwnd As Integer, ByRef lpRect As RectType) As Integer
    Public Declare Function WinHelp Lib "user32" Alias "WinHelpA" (ByVal hwnd As Integer, ByVal lpHelpFile As String, ByVal wCommand As Integer, ByVal dwData As Integer) As Integer

    ''' <summary>
    ''' Passed as WinHelp's wCommand, it makes dwData a help context ID.
    ''' </summary>
    Public Const HELP_CONTEXT As Short = &H1S
    Public gobjGeoApp As Object

#Region "Sub: Main_Renamed"

    Public Sub Main_Renamed()

    End Sub

#End Region

End Module
