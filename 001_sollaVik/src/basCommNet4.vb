Module basCommNet4

    Public Sub pSleepDoEvents(ByVal mSec As Long)
        Dim lngCnt As Long

        ' Waits in 10 ms steps, so 25 gives 30 ms; zero or less skips waiting.
        For lngCnt = 0 To mSec - 1 Step 10
            Threading.Thread.Sleep(10)
            System.Windows.Forms.Application.DoEvents()
        Next lngCnt

    End Sub

    Public Function pURLDecode(ByVal strIn As String) As String
        ' Stays the result if decoding throws.
        pURLDecode = strIn

        Try
            pURLDecode = System.Net.WebUtility.UrlDecode(strIn)
        Catch ex As Exception
            Exit Function
        End Try

    End Function

End Module
