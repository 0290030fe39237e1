Option Explicit On

''' <summary>
''' Gathers small helpers for a Windows Forms program: text-to-number and text conversions, URL
''' decoding, paths of its own executable, a per-user autostart entry in the registry, and the
''' working area of the current screen. The three registry functions share mREG_RUN and name their
''' value with pGetApp2RouteExecuteName, so the check, set and delete calls all act on one entry as
''' long as the executable keeps its file name. Each registry function catches every exception and
''' reports it only as eRetCode.failed.
''' </summary>
Module basCommNet4

    Public Enum eRetCode
        ok = 0
        failed
    End Enum

    Public Enum eGetSave
        eGet
        eSave
    End Enum

    ' The result of the last call that the callers keep.
    Public pRetVal As eRetCode

    ' This program's value under it: the exe's name without extension, and its full path.
    Private Const mREG_RUN As String = "Software\Microsoft\Windows\CurrentVersion\Run"

    Public Sub pSleepDoEvents(mSec As Long)
        Dim i As Long
        ' Sleeps in 10 ms slices, rounding up: 25 gives 30 ms; zero or less never sleeps.
        For i = 0 To (mSec - 1) Step 10
            Threading.Thread.Sleep(10)
            ' DoEvents between slices keeps the form's message loop running, so the window
            ' repaints and handles input while the caller waits.
            Application.DoEvents()
        Next
    End Sub

    Public Function pURLDecode(strIn As String) As String
        Dim strRet As String
        ' Kept as the result if decoding throws.
        strRet = strIn
        Try
            ' Percent escapes and plus signs are both decoded, so "a%20b+c" becomes "a b c".
            strRet = System.Net.WebUtility.UrlDecode(strIn)
        Catch ex As Exception
        End Try
        pURLDecode = strRet
    End Function

    Public Function pIn2Number(strIn As String) As Double
        Dim dblRet As Double = 0
        ' A text that holds no number gives 0.
        If IsNumeric(strIn) Then dblRet = CDbl(strIn)
        pIn2Number = dblRet
    End Function

    Public Function pIn2String(objIn As Object, bolTrim As Boolean, strDefault As String) As String
        Dim strRet As String = strDefault
        If objIn IsNot Nothing Then strRet = objIn.ToString()
        ' With trimming on, strDefault needs a value whenever objIn can be Nothing, because the
        ' default is trimmed as well.
        If bolTrim = True Then strRet = strRet.Trim()
        pIn2String = strRet
    End Function

    Public Function pGetAppExeName() As String
        ' Location is the file of the assembly that holds this module, so the name comes from that
        ' file.
        pGetAppExeName = System.IO.Path.GetFileName(System.Reflection.Assembly.GetExecutingAssembly().Location)
    End Function

    Public Function pGetApp2RouteExecuteName() As String
        pGetApp2RouteExecuteName = System.IO.Path.GetFileNameWithoutExtension(pGetAppExeName())
    End Function

    Public Function pAdd_PathFile(strPath As String, strFile As String) As String
        pAdd_PathFile = System.IO.Path.Combine(strPath, strFile)
    End Function

    Public Function pGetPath2GalratecAppSettingExeRoute() As String
        ' The settings sit beside the executable.
        pGetPath2GalratecAppSettingExeRoute = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
    End Function

    Public Function pChkRegKey2AutoStart() As eRetCode
        Dim eRet As eRetCode = eRetCode.failed
        Try
            Using objKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(mREG_RUN)
                ' When the Run key is missing, OpenSubKey gives Nothing and the call on it throws,
                ' so the catch leaves the result failed, the same as when the value is absent.
                If objKey.GetValue(pGetApp2RouteExecuteName()) IsNot Nothing Then eRet = eRetCode.ok
            End Using
        Catch ex As Exception
        End Try
        pChkRegKey2AutoStart = eRet
    End Function

    Public Function pREGSet2AutoRun() As eRetCode
        Dim eRet As eRetCode = eRetCode.failed
        Try
            Using objKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(mREG_RUN)
                ' CreateSubKey opens the Run key for writing or creates it first, and SetValue
                ' overwrites any earlier path stored under the same name.
                objKey.SetValue(pGetApp2RouteExecuteName(), System.Reflection.Assembly.GetExecutingAssembly().Location)
            End Using
            eRet = eRetCode.ok
        Catch ex As Exception
        End Try
        pREGSet2AutoRun = eRet
    End Function

    Public Function pREGDel2AutoRun() As eRetCode
        Dim eRet As eRetCode = eRetCode.failed
        Try
            Using objKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(mREG_RUN, True)
                ' Passing False lets an absent value still count as success, so this fails only on
                ' a missing Run key or a registry error.
                objKey.DeleteValue(pGetApp2RouteExecuteName(), False)
            End Using
            eRet = eRetCode.ok
        Catch ex As Exception
        End Try
        pREGDel2AutoRun = eRet
    End Function

    Public Sub pGetScreenAreaXy(ByRef lngLeft As Long, ByRef lngTop As Long, ByRef lngRight As Long, ByRef lngBottom As Long)
        ' The working area of the screen under the mouse pointer.
        Dim objArea As Rectangle = Screen.FromPoint(Cursor.Position).WorkingArea
        lngLeft = objArea.Left
        lngTop = objArea.Top
        ' Right and Bottom lie one pixel past the area: a 1920 by 1080 screen with a 40-pixel
        ' taskbar at the bottom gives 0, 0, 1920, 1040.
        lngRight = objArea.Right
        lngBottom = objArea.Bottom
    End Sub

End Module
