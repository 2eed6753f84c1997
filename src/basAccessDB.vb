Option Explicit On
Imports System.Data.OleDb

Module basAccessDB

    ''' <summary>
    ''' Opens the Access database file into rConn. Returns failed when it cannot; with bolMsg the
    ''' reason is also shown.
    ''' </summary>
    Public Function pOLEDBConnectDB(ByVal strMDBFile As String, ByRef rConn As OleDbConnection,
                                    ByVal strUser As String, ByVal strPassword As String,
                                    ByVal bolMsg As Boolean) As eRetCode
        Dim strConn As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & strMDBFile & ";"
        If strUser <> "" Then strConn = strConn & "User ID=" & strUser & ";"
        If strPassword <> "" Then strConn = strConn & "Jet OLEDB:Database Password=" & strPassword & ";"

        Try
            rConn = New OleDbConnection(strConn)
            rConn.Open()
            Return eRetCode.ok
        Catch ex As Exception
            If bolMsg Then MsgBox("データベースに接続できませんでした." & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, "確認")
            Return eRetCode.failed
        End Try
    End Function

End Module
