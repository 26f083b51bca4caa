' Reads and writes keys in an .ini file named after the application title, stored in the
' application folder, through the Win32 profile-string functions.
Imports System
Imports System.Runtime.InteropServices

Namespace NordeZo
Module Read_Writeini
    ''' <summary>
    ''' Returns False when the API reports failure (0) or when any error is raised; the handler
    ''' resumes at L0 so that False is kept.
    ''' </summary>
    Public Function WriteINI(ByVal strSection As String, ByVal strKey As String, ByVal strTesto As String) As Boolean
        On Error GoTo L1
        Dim i As Integer
        WriteINI = True
        i = WritePrivateProfileString(strSection, strKey, strTesto, My.Application.Info.DirectoryPath & "\" & My.Application.Info.Title & ".ini")
        If ((i = 0) And (WriteINI)) Then
        End If
        Return (IIf(i = 0, False, True))
L0:
        Exit Function
L1:
        WriteINI = False
        Resume L0

    End Function

    Private Declare Auto Function WritePrivateProfileString Lib "kernel32.dll" Alias "WritePrivateProfileString" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Int32

    Private Declare Auto Function GetPrivateProfileString Lib "kernel32.dll" _
    Alias "GetPrivateProfileString" _
   (ByVal lpApplicationName As String, _
    ByVal lpKeyName As String, _
    ByVal lpDefault As String, _
    ByVal lpReturnedString As String, _
    ByVal nSize As Int32, _
    ByVal lpFileName As String) As Int32

    ''' <summary>
    ''' Reads into a buffer of 255 spaces, so longer values come back cut short. Only the characters
    ''' the API reports as copied are returned, and a missing key yields lpDefault.
    ''' </summary>
    Friend Function ReadINI(ByVal Section As String, ByVal Key As String, Optional ByVal lpDefault As String = "", Optional ByVal bRaiseError As Boolean = False) As String
        Dim ReturnedString As String = New String(Chr(32), 255)
        Dim ReturnLength As Int32

        Dim NomeProfilo, NomeAssembly As String

        NomeAssembly = My.Application.Info.Title
        NomeProfilo = My.Application.Info.DirectoryPath & "\" & NomeAssembly & ".ini"

        ReturnLength = GetPrivateProfileString(Section, Key, lpDefault, ReturnedString, ReturnedString.Length, NomeProfilo)

        If ((ReturnLength = 0) And (bRaiseError)) Then
        End If

        Return ReturnedString.Substring(0, ReturnLength)

    End Function

End Module
End Namespace
