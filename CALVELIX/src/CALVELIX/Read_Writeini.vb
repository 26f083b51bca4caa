' Reads and writes values in an INI file that sits in the application's directory and is named
' after the application title, using the Windows profile-string API. Both functions build the same
' path, so a value that WriteINI stores under a section and key can be read back by ReadINI with
' the same pair.
Namespace CALVELIX
Module Read_Writeini
    Private Declare Auto Function GetPrivateProfileString Lib "kernel32.dll" Alias "GetPrivateProfileString" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer

    Private Declare Auto Function WritePrivateProfileString Lib "kernel32.dll" Alias "WritePrivateProfileString" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer

    Public Function WriteINI(ByVal strSection As String, ByVal strKey As String, ByVal strTesto As String) As Boolean
        On Error GoTo ERR_WriteINI

        Dim lngNumOfCharacters As Integer
        Dim bAns As Boolean = True
        Dim sNomeInif As String = My.Application.Info.DirectoryPath & _
            "\" & My.Application.Info.Title & ".ini"
        ' A nonzero API result means success and becomes True. If a runtime error jumps to the
        ' handler, WriteINI is never assigned, so it returns False.
        lngNumOfCharacters = WritePrivateProfileString(strSection, strKey, strTesto, sNomeInif)

        If lngNumOfCharacters = 0 And bAns Then
        End If
        WriteINI = IIf(lngNumOfCharacters = 0, False, True)

EXIT_WriteINI:
        Exit Function
ERR_WriteINI:
        bAns = False
        Resume EXIT_WriteINI
    End Function

    Friend Function ReadINI(ByVal Section As String, ByVal Key As String, Optional ByVal lpDefault As String _
                            = "", Optional ByVal bRaiseError As Boolean = False) As String

        ' The 255-character buffer limits how much of a value can come back. The API returns the
        ' number of characters it copied, and Substring(0, nCount) drops the space padding. For
        ' example, a stored "abc" gives nCount 3 and returns "abc". A missing key gets lpDefault
        ' copied into the buffer instead.
        Dim lpBuffer As String = New String(" "c, 255)
        Dim nBufferSize As Integer = lpBuffer.Length
        Dim nCount As Integer
        Dim sFileName As String = My.Application.Info.DirectoryPath _
            & "\" & My.Application.Info.Title & ".ini"

        'assign the default value before the call
        'it'll be changed by the API if a value is found
        nCount = GetPrivateProfileString(Section, Key, lpDefault, lpBuffer, _
                                            nBufferSize, sFileName)

        If nCount = Nothing And bRaiseError Then
        End If
        Return lpBuffer.Substring(0, nCount)
    End Function

End Module
End Namespace
