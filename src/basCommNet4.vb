Module basCommNet4
    ' ****************************************************************
    '     PURPOSE: Waits while the form goes on handling its events.
    '
    '      INPUT: mSec: the wait in milliseconds
    ' ****************************************************************
    Public Sub pSleepDoEvents(ByVal mSec As Long)
        Dim i As Long
        ' Waits in 10 ms slices, rounding up: 25 gives 30 ms; zero or negative gives no wait.
        For i = 0 To mSec - 1 Step 10
            System.Threading.Thread.Sleep(10)
            System.Windows.Forms.Application.DoEvents()
        Next i
    End Sub

    ' ****************************************************************
    '     PURPOSE: Unescape
    '      INPUT: strIn: URL-encoded text
    '     OUTPUT: the decoded text
    ' ****************************************************************
    Public Function pURLDecode(ByVal strIn As String) As String
        ' Set first so a decoding exception returns the input unchanged.
        pURLDecode = strIn
        Try
            pURLDecode = System.Net.WebUtility.UrlDecode(strIn)
        Catch ex As Exception
        End Try
    End Function
End Module
