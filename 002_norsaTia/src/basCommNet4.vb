Option Explicit On

Module basCommNet4

    Public Sub pSleepDoEvents(mSec As Long)
        Dim i As Long
        ' Sleeps in 10 ms slices, rounding up: 25 gives 30 ms; zero or less never sleeps.
        For i = 0 To (mSec - 1) Step 10
            Threading.Thread.Sleep(10)
            Application.DoEvents()
        Next
    End Sub

    Public Function pURLDecode(strIn As String) As String
        Dim strRet As String
        ' Kept as the result if decoding throws.
        strRet = strIn
        Try
            strRet = System.Net.WebUtility.UrlDecode(strIn)
        Catch ex As Exception
        End Try
        pURLDecode = strRet
    End Function

End Module
