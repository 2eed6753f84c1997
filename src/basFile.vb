Option Explicit On
Imports System.IO

Module basFile

    ''' <summary>
    ''' The folder that holds the program, taken from its own assembly, so that it is the same when
    ''' the form runs inside another host.
    ''' </summary>
    Public Function pGetAppPath() As String
        Return Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
    End Function

    ''' <summary>
    ''' The program's file name without its extension.
    ''' </summary>
    Public Function pGetApp2RouteExecuteName() As String
        Return Path.GetFileNameWithoutExtension(System.Reflection.Assembly.GetExecutingAssembly().Location)
    End Function

    Public Function pAdd_PathFile(ByVal strFolder As String, ByVal strName As String) As String
        Return Path.Combine(strFolder, strName)
    End Function

    Public Function pAdd_PathFileNet(ByVal strFolder As String, ByVal strName As String) As String
        Return pAdd_PathFile(strFolder, strName)
    End Function

    Public Function pGetFilePathName2FileNameNet(ByVal strPath As String) As String
        Return Path.GetFileName(strPath)
    End Function

    Public Function pChk_File(ByVal strPath As String) As eRetCode
        Return If(File.Exists(strPath), eRetCode.ok, eRetCode.failed)
    End Function

    Public Sub pCreateFolder(ByVal strPath As String)
        If Not Directory.Exists(strPath) Then Directory.CreateDirectory(strPath)
    End Sub

    ''' <summary>
    ''' Deletes the file. When it cannot, strMsg, if given, is shown with the reason.
    ''' </summary>
    Public Function pFileDelete(ByVal strPath As String, ByVal strMsg As String) As eRetCode
        Try
            File.Delete(strPath)
            Return eRetCode.ok
        Catch ex As Exception
            If strMsg <> "" Then MsgBox(strMsg & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, "確認")
            Return eRetCode.failed
        End Try
    End Function

    Public Function pGetPath2DeskTop() As String
        Return Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
    End Function

    ''' <summary>
    ''' The folder, per user and per program, that keeps the program's settings; created when missing.
    ''' </summary>
    Public Function pGetPath2GalratecAppSettingExeRoute() As String
        pGetPath2GalratecAppSettingExeRoute = pAdd_PathFile(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), pGetApp2RouteExecuteName())
        pCreateFolder(pGetPath2GalratecAppSettingExeRoute)
    End Function

    ''' <summary>
    ''' Hands the path to Windows Explorer: a folder opens in it, a file in its program.
    ''' </summary>
    Public Sub pOpenExplorer(ByVal strPath As String)
        Process.Start("explorer.exe", """" & strPath & """")
    End Sub

End Module
