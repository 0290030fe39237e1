Option Explicit On

Imports System.Runtime.InteropServices
Imports VB = Microsoft.VisualBasic

Module basWinAPI
    '*****************************************************************
    ' 定数(API用)
    '*****************************************************************
    Private Const DVASPECT_CONTENT As Integer = 1 'Direct(Content) view

    Private Const mHWND_BOTTOM As Integer = 1
    Private Const mHWND_BROADCAST As Long = &HFFFF&
    Private Const mHWND_DESKTOP As Integer = 0
    Private Const mHWND_NOTOPMOST As Integer = (-2)
    Private Const mHWND_TOP As Integer = 0
    Private Const mHWND_TOPMOST As Integer = (-1)
    Private Const mSWP_FRAMECHANGED As Integer = 32      ' The frame changed: send WM_NCCALCSIZE
    Private Const mSWP_DRAWFRAME As Integer = mSWP_FRAMECHANGED ' The frame changed: send WM_NCCALCSIZE
    Private Const mSWP_HIDEWINDOW As Integer = 128          ' Hides the window.
    Private Const mSWP_NOACTIVATE As Integer = 16           ' Does not activate the window. If this flag is not set,
    '                           ' the window is activated and moved to the top of
    '                           ' either the topmost or non-topmost group (depending
    '                           '  on the setting of the hWndInsertAfter parameter).
    Private Const mSWP_NOCOPYBITS As Integer = 256          ' Discards the entire contents of the client area.
    ' If this flag is not specified, the valid contents of
    '  the client area are saved and copied back into the
    '  client area after the window is sized or positioned.
    Private Const mSWP_NOMOVE As Integer = 2               ' Retains the current position (ignores the x and y parameters).
    Private Const mSWP_NOOWNERZORDER As Integer = 512      '  Does not change the owner window's position in the
    '  Z order.
    Private Const mSWP_NOREDRAW As Integer = 8              ' Does not redraw changes. If this flag is set, no repainting
    ' of any kind occurs. This applies to the client area,
    '  the nonclient area (including the title bar and
    '  scroll bars), and any part of the parent window uncovered
    '  as a result of the window being moved. When this flag
    '  is set, the application must explicitly invalidate or
    '  redraw any parts of the window and parent window that
    '  need redrawing.
    Private Const mSWP_NOREPOSITION As Integer = 512
    Private Const mSWP_NOSIZE As Integer = 1                 ' Retains the current size (ignores the cx and cy parameters).
    Private Const mSWP_NOZORDER As Integer = 4               ' Retains the current Z order (ignores the hWndInsertAfter parameter).

    Private Const mSWP_SHOWWINDOW As Integer = 64            ' Displays the window.

    Private Const mSW_NORMAL As Integer = 1

    Private Const SYNCHRONIZE As Integer = &H100000
    Private Const PROCESS_TERMINATE As Integer = (&H1)

    Private Const TH32CS_SNAPHEAPLIST As Integer = &H1      ' Takes a snapshot of all heaps associated
    ' with the specified process.
    Private Const TH32CS_SNAPPROCESS As Integer = &H2       ' Takes a snapshot of all processes in the system.
    Private Const TH32CS_SNAPTHREAD As Integer = &H4        ' Takes a snapshot of all threads in the system.
    Private Const TH32CS_SNAPMODULE As Integer = &H8        ' Takes a snapshot of all modules in the
    ' specified process.
    Private Const TH32CS_SNAPALL As Integer = TH32CS_SNAPHEAPLIST Or TH32CS_SNAPPROCESS Or _
                                                 TH32CS_SNAPTHREAD Or TH32CS_SNAPMODULE
    Private Const SIZEOF_PROCESSENTRY32 As Integer = 296
    '*****************************************************************
    ' WIN API Declare
    '*****************************************************************
    Private Declare Function OleDraw Lib "ole32" (ByVal pUnk As IntPtr, _
                ByVal dwAspect As Integer, ByVal hdcDraw As IntPtr, _
                ByRef lprcBounds As Rectangle) As Integer

    Private Declare Function PrintWindow Lib "user32" (ByVal hwnd As IntPtr, ByVal hDC As IntPtr, ByVal nFlags As Integer) As Boolean

    Private Declare Function SetWindowPos Lib "user32" (ByVal hWnd As IntPtr, _
         ByVal hWndInsertAfter As IntPtr, ByVal x As IntPtr, ByVal y As IntPtr, ByVal cx As IntPtr, ByVal cy As IntPtr, ByVal wFlags As IntPtr) As IntPtr
    Private Declare Function SetParent Lib "user32" (ByVal hWnd As IntPtr, _
         ByVal hProgramManagerHandle As IntPtr) As IntPtr
    Private Declare Auto Function FindWindow Lib "user32" _
        (ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
    Private Declare Auto Function ShowWindow Lib "user32" _
        (ByVal hWnd As IntPtr, ByVal nCmdShow As Integer) As Integer
    Private Declare Auto Function SetForegroundWindow Lib "user32" _
        (ByVal hWnd As IntPtr) As Boolean

    Private Declare Function SHEmptyRecycleBin Lib "shell32" Alias "SHEmptyRecycleBinA" (ByVal hwnd As IntPtr, _
        ByVal pszRootPath As String, ByVal dwFlags As IntPtr) As IntPtr    'Not supported in 95/98 

    Private Declare Function OpenProcess Lib "kernel32" (ByVal dwDesiredAccess As Integer, _
                                       ByVal bInheritHandle As Integer, ByVal dwProcessId As Integer) As Integer
    Private Declare Function CloseHandle Lib "kernel32" (ByVal hObject As Integer) As Integer
    Private Declare Function TerminateProcess Lib "kernel32" (ByVal hProcess As Integer, ByVal uExitCode As Integer) As Integer

    Private Declare Function CreateToolhelp32Snapshot Lib "kernel32" _
                     (ByVal Flags As Integer, ByVal ProcessID As Integer) As Integer
    Private Declare Function Process32First Lib "kernel32" (ByVal lngHandleshot As Integer, _
                                       ByRef ProcessEntry As PROCESSENTRY32) As Integer
    Private Declare Function Process32Next Lib "kernel32" (ByVal lngHandle As Integer, _
                                       ByRef ProcessEntry As PROCESSENTRY32) As Integer
    Private Structure PROCESSENTRY32
        Dim Size As Integer
        Dim RefCount As Integer
        Dim ProcessID As Integer
        Dim HeapID As Integer
        Dim ModuleID As Integer
        Dim ThreadCount As Integer
        Dim ParentProcessID As Integer
        Dim BasePriority As Integer
        Dim Flags As Integer
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=261)>
        Dim FileName As String
    End Structure
    '***********************
    'Win API(Declare Function)
    '***********************
    Private Declare Function GetSystemMenu Lib "user32.dll" (ByVal hwnd As IntPtr, ByVal bRevert As IntPtr) As IntPtr
    Private Declare Function RemoveMenu Lib "user32.dll" (ByVal hMenu As IntPtr, _
                                ByVal nPosition As IntPtr, ByVal wFlags As IntPtr) As Long
    Private mSC_CLOSE As IntPtr = &HF060
    Private mMF_BYCOMMAND As IntPtr = 0

    Public Sub pRemoveTitleBarCloseButton(ByRef objF As Form)
        Try
            Dim hMenuh As IntPtr = _
                basWinAPI.GetSystemMenu(objF.Handle, False)
            basWinAPI.RemoveMenu(hMenuh, mSC_CLOSE, mMF_BYCOMMAND)

        Catch ex As Exception

        End Try
    End Sub

    Public Sub pSetWindowPos2Low(hWnd As Long, Optional bolSetWinPosXY As Boolean = True)
        Dim wrc As IntPtr = 0
        Dim hWndInsertAfter As IntPtr = mHWND_BOTTOM
        Dim x As IntPtr = 0
        Dim y As IntPtr = 0
        Dim cx As IntPtr = 0
        Dim cy As IntPtr = 0
        Dim wFlags As IntPtr = mSWP_NOSIZE Or mSWP_NOMOVE
        Try
            Dim lpClassName As String = Nothing
            Dim lpWindowName As String = "Program Manager"
            Dim hProgramManagerHandle As IntPtr = FindWindow(lpClassName, lpWindowName)

            If bolSetWinPosXY Then
                wrc = SetWindowPos(hWnd, hWndInsertAfter, x, y, cx, cy, wFlags)
            Else
                wrc = SetParent(hWnd, hProgramManagerHandle)
            End If

        Catch ex As Exception

        End Try
    End Sub
    Public Function pShowPrevProcess(hWnd As Long) As Boolean
        Dim crpro As Process = Process.GetCurrentProcess()
        Dim ps() As Process = Process.GetProcessesByName(crpro.ProcessName)
        Dim myId As Integer = crpro.Id
        For Each p As Process In ps
            If p.Id = myId Then
                Continue For
            End If
            ShowWindow(p.MainWindowHandle, mSW_NORMAL)
            SetForegroundWindow(p.MainWindowHandle)
            Return True
        Next
        Return False

    End Function
    Public Sub pSetWindowPos2TopMost(hWnd As Long)
        Dim wrc As IntPtr = 0
        Dim hWndInsertAfter As IntPtr = mHWND_TOPMOST
        Dim x As IntPtr = 0
        Dim y As IntPtr = 0
        Dim cx As IntPtr = 0
        Dim cy As IntPtr = 0
        Dim wFlags As IntPtr = mSWP_NOSIZE Or mSWP_NOMOVE
        Try
            wrc = SetWindowPos(hWnd, hWndInsertAfter, x, y, cx, cy, wFlags)

        Catch ex As Exception
        End Try
    End Sub
    Public Sub pSetWindowPos2TopFocus(hWnd As Long)
        Dim wrc As IntPtr = 0
        Dim hWndInsertAfter As IntPtr = mHWND_TOP
        Dim x As IntPtr = 0
        Dim y As IntPtr = 0
        Dim cx As IntPtr = 0
        Dim cy As IntPtr = 0
        Dim wFlags As IntPtr = mSWP_NOSIZE Or mSWP_NOMOVE
        Try
            wrc = SetWindowPos(hWnd, hWndInsertAfter, x, y, cx, cy, wFlags)

        Catch ex As Exception
        End Try
    End Sub
    '*****************************************************************
    'ゴミ箱を空にする.
    '*****************************************************************
    Public Function pDelDustBox(ByVal Handle As IntPtr) As eRetCode
        Dim rRtn As eRetCode
        Dim strPath As String = ""
        Try
            rRtn = SHEmptyRecycleBin(Handle, strPath, 1)
        Catch Ex As Exception
            rRtn = eRetCode.failed
        End Try
        Return rRtn
    End Function
    '*****************************************************************
    ' pGetProcess
    '*****************************************************************
    Public Function pGetProcess(ByRef rName() As String) As eRetCode
        Dim lngHandleshot As Integer
        Dim lngNextProcess As Integer
        Dim Pe As PROCESSENTRY32
        Dim strPEstring As String
        Dim rRtn As eRetCode = eRetCode.failed
        Dim i As Integer = -1
        Dim intLoopCnt As Integer = 0
        ReDim rName(0)
        lngHandleshot = CreateToolhelp32Snapshot(TH32CS_SNAPPROCESS, 0)

        Pe.Size = SIZEOF_PROCESSENTRY32
        lngNextProcess = Process32First(lngHandleshot, Pe)

        Do While lngNextProcess <> 0
            intLoopCnt += 1
            If intLoopCnt > 10000 Then
                Exit Do
            End If
            If InStr(Pe.FileName, vbNullChar) > 0 Then
                strPEstring = Left(Pe.FileName, InStr(Pe.FileName, vbNullChar) - 1)
            Else
                strPEstring = pIn2String(Pe.FileName, False, "")
            End If

            i += 1
            ReDim Preserve rName(i)
            rName(i) = strPEstring

            lngNextProcess = Process32Next(lngHandleshot, Pe)
        Loop

        If i > -1 Then
            rRtn = eRetCode.ok
        End If
        CloseHandle(lngHandleshot)
        Return rRtn
    End Function

    Public Function pAppPrevInstance() As eRetCode
        Dim rRtn As eRetCode = eRetCode.failed
        Dim strMyName As String = UCase(pGetAppExeName())
        Dim ai() As String
        Dim gi As Integer = 0
        Dim si As Integer = 0

        ReDim ai(0)
        pRetVal = pGetProcess(ai)
        If pRetVal <> eRetCode.failed Then
            For gi = 0 To UBound(ai)
                If strMyName = UCase(ai(gi)) Then
                    si = si + 1
                End If
            Next gi
        End If

        If si > 1 Then
            rRtn = eRetCode.ok
        End If

        Return rRtn
    End Function
    '*****************************************************************
    ' capture( control )
    '*****************************************************************
    Public Function pCaptureControlAPI(objCtrl As Control) As Bitmap
        Dim bmp As New Bitmap(objCtrl.Width, objCtrl.Height)
        Dim g As Graphics = Graphics.FromImage(bmp)
        Dim hdc As IntPtr = g.GetHdc()

        Try
            'コントロールを描画する
            PrintWindow(objCtrl.Handle, hdc, 0)
            g.ReleaseHdc(hdc)
            g.Dispose()
            Return bmp
        Catch ex As Exception
            Return bmp
        End Try
    End Function
    '*****************************************************************
    ' capture( WebBrowser )
    '*****************************************************************
    Public Function pCaptureWebBrowser(objCtrl As WebBrowser) As Bitmap
        Dim bmp As New Bitmap(objCtrl.Width, objCtrl.Height)
        Dim g As Graphics = Graphics.FromImage(bmp)
        Dim hdc As IntPtr = g.GetHdc()
        'WebBrowserのComオブジェクトを取得する
        Dim pUnk As IntPtr = Marshal.GetIUnknownForObject( _
            objCtrl.ActiveXInstance)

        Dim rect As New Rectangle(0, 0, bmp.Width, bmp.Height)
        Try
            'WebBrowserを描画する
            OleDraw(pUnk, DVASPECT_CONTENT, hdc, rect)
            Return bmp
        Catch ex As Exception
            Return bmp
        Finally
            'リソースを解放する
            Marshal.Release(pUnk)
            g.Dispose()
        End Try
    End Function
End Module
