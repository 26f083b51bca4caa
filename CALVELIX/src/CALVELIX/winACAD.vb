' Finds IntelliCAD windows by walking the window tree with user32 calls, then enables, focuses or
' reparents them. FindWindowLike starts at the desktop and descends recursively, matching each
' window's title and class name against Like patterns. Option Compare Text makes those matches
' case-insensitive. ICADhWnd and AttivaIntelliCAD use it with different title patterns, and
' EnableICAD builds on ICADhWnd. The Static counter LCount is shared by every FindWindowLike call,
' including nested ones, so it records how deep the current search has recursed.
Option Compare Text


Namespace CALVELIX
Module winACAD

    ' ----------------------------- CONSTANTS ---------------------------------
    Public Const GW_HWNDFIRST As Int16 = 0
    Public Const GW_HWNDLAST As Int16 = 1
    Public Const GW_HWNDNEXT As Int16 = 2
    Public Const GW_HWNDPREV As Int16 = 3
    Public Const GW_OWNER As Int16 = 4
    Public Const GW_CHILD As Int16 = 5
    Public Const WM_SYSCOMMAND As Int16 = &H112
    Public Const SC_RESTORE As Integer = &HF120&
    Public Const GWL_STYLE As Int16 = (-16)
    ''' <summary>
    ''' Only the high bit is set here, so the Integer constant is negative. It is OR-ed in by
    ''' SetAsParent.
    ''' </summary>
    Public Const WS_POPUP As Integer = &H80000000

    ' ----------------------------- API DECLARATIONS --------------------------


    Public Declare Function GetDesktopWindow Lib "user32" Alias "GetDesktopWindow" () As Integer
    Public Declare Function GetWindow Lib "user32" Alias "GetWindow" (ByVal hwnd As Integer, ByVal wCmd As Integer) As Integer
    Public Declare Function GetWindowText Lib "user32" Alias "GetWindowTextA" (ByVal hwnd As Integer, ByVal lpString As String, ByVal cch As Integer) As Integer
    Public Declare Function GetClassName Lib "user32" Alias "GetClassNameA" (ByVal hwnd As Integer, ByVal lpClassName As String, ByVal nMaxCount As Integer) As Integer
    Public Declare Function SendMessageLong Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    Public Declare Function SetForegroundWindow Lib "user32" Alias "SetForegroundWindow" (ByVal hwnd As Integer) As Integer
    Public Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As Object) As Integer
    Public Declare Function BringWindowToTop Lib "user32" Alias "BringWindowToTop" (ByVal hwnd As Integer) As Integer
    Public Declare Function SetParent Lib "user32" Alias "SetParent" (ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer
    Public Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer) As Integer
    Public Declare Function SetWindowLong Lib "user32" Alias "SetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer

    Private Declare Function EnableWindow Lib "user32" (ByVal hwnd As Integer, ByVal fEnable As Integer) As Integer

    ''' <summary>
    ''' Returns 0 when no window matches, because FindWindowLike then never assigns its result.
    ''' </summary>
    Function ICADhWnd() As Integer
        Dim WindowText As String = "ProgeSOFT IntelliCAD*"
        Dim ClassName As String = "IntelliCAD*"

        'interroga tutte le letture degli handle delle window aperte
        ICADhWnd = FindWindowLike(0, WindowText, ClassName)
    End Function

    Sub SetAsParent(ByRef hWndMother As Integer, ByRef hWndChild As Integer)
        Dim lngStyle As Integer

        ' The window is reparented first. After that, the current style is read and WS_POPUP is
        ' OR-ed into it, so every existing style bit is kept.
        SetParent(hWndChild, hWndMother)

        lngStyle = GetWindowLong(hWndChild, GWL_STYLE)
        SetWindowLong(hWndChild, GWL_STYLE, lngStyle Or WS_POPUP)
    End Sub

    Sub EnableICAD(ByRef Abilita As Boolean)
        ' CInt(True) is -1, which is nonzero and enables the window, while False gives 0 and
        ' disables it. If nothing matches, handle 0 is passed.
        EnableWindow(ICADhWnd(), CInt(Abilita))
    End Sub


    Sub AttivaIntelliCAD()
        Dim myCADHwnd As Integer
        Dim WindowText As String = "TALLELIO CAD 4.*"
        Dim ClassName As String = "IntelliCAD*"
        myCADHwnd = FindWindowLike(0, WindowText, ClassName)
        ' Any nonzero handle counts as True here, and 0 means no window matched the pattern.
        If myCADHwnd Then
            BringWindowToTop(myCADHwnd)
            SetForegroundWindow(myCADHwnd)
        End If
    End Sub
    ' ----------------------------- FUNCTIONS ---------------------------------

    ' finds the window handle of a given CAD
    Function FindWindowLike(ByVal hWndStart As Integer, ByRef WindowText As String, ByRef Classname As String) As Integer
        Dim hwnd As Integer, CurrWndText As String, CurrClassname As String, r As Integer
        ' LCount is 0 only in the outermost call. That is the only place a zero start handle is
        ' replaced by the desktop window.
        Static LCount As Int16

        ' don't stop returning until we've
        ' returned from all our calls

        If LCount = 0 Then
            ' yes this is the main procedure
            If hWndStart = 0 Then
                ' no starting handle specified...
                ' start with the desktop (top
                ' level window)
                hWndStart = GetDesktopWindow()
            End If
        End If

        ' call recursively (after increasing indirection level)
        LCount = LCount + 1
        hwnd = GetWindow(hWndStart, GW_CHILD)

        Do While hwnd <> 0
            ' Each child's subtree is searched before the child itself is tested. Every later
            ' match overwrites FindWindowLike, so the result is the last matching window in
            ' enumeration order, not the first.
            r = FindWindowLike(hwnd, WindowText, Classname)
            If r <> 0 Then FindWindowLike = r
            ' search each window at this level
            CurrWndText = Space(255)
            ' GetWindowText returns the count of characters copied, and Left trims the padding. A
            ' window without a title yields an empty string, which only a pattern such as "*" can
            ' match.
            r = GetWindowText(hwnd, CurrWndText, 255)
            CurrWndText = Left(CurrWndText, r)

            CurrClassname = Space(255)
            r = GetClassName(hwnd, CurrClassname, 255)
            CurrClassname = Left(CurrClassname, r)

            ' Both conditions must hold. For example, the title "progesoft intellicad 2000"
            ' matches "ProgeSOFT IntelliCAD*" under case-insensitive comparison.
            If CurrWndText Like WindowText And CurrClassname Like Classname Then FindWindowLike = hwnd

            ' The loop steps to the next sibling and ends when GetWindow returns 0.
            hwnd = GetWindow(hwnd, GW_HWNDNEXT)
        Loop

        ' we've returned from one more call
        LCount = LCount - 1
    End Function


End Module
End Namespace
