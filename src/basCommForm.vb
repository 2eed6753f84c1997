Option Explicit On
Imports System.ComponentModel
Imports System.IO

Module basCommForm

    ''' <summary>
    ''' The form properties that pGetSaveFormSetting keeps, in the order of its flags.
    ''' </summary>
    Private ReadOnly mFormSetting() As String = {"Size", "WindowState", "Location", "TopMost", "Opacity", "BackColor", "ForeColor", "Font"}

    ''' <summary>
    ''' Adds strItem to the list. bolNoDuplicate passes over an item already listed, bolTop puts it
    ''' first instead of last, bolSelect selects it (which brings it into view), bolClear empties
    ''' the list first, bolTrim trims it, bolSkipEmpty passes over an empty item, and bolDoEvents
    ''' lets the list paint at once.
    ''' </summary>
    Public Sub pAddListBoxItem(ByVal strItem As String, ByVal objList As ListBox,
                               ByVal bolNoDuplicate As Boolean, ByVal bolTop As Boolean,
                               ByVal bolSelect As Boolean, ByVal bolClear As Boolean,
                               ByVal bolTrim As Boolean, ByVal bolSkipEmpty As Boolean,
                               ByVal bolDoEvents As Boolean)
        Dim intIdx As Integer = 0

        If bolClear Then objList.Items.Clear()
        If bolTrim Then strItem = strItem.Trim()
        If bolSkipEmpty AndAlso strItem = "" Then Exit Sub
        If bolNoDuplicate AndAlso objList.Items.Contains(strItem) Then Exit Sub

        If bolTop Then
            objList.Items.Insert(0, strItem)
        Else
            intIdx = objList.Items.Add(strItem)
        End If
        If bolSelect Then objList.SelectedIndex = intIdx
        If bolDoEvents Then Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Turns the buttons of the form on or off; bolChild also those inside its panels and boxes.
    ''' </summary>
    Public Sub pEnabledCommandBoutton(ByVal objForm As Control, ByVal bolEnabled As Boolean,
                                      ByVal bolChild As Boolean, ByVal bolDoEvents As Boolean)
        For Each objControl As Control In objForm.Controls
            If TypeOf objControl Is Button Then objControl.Enabled = bolEnabled
            If bolChild AndAlso objControl.HasChildren Then pEnabledCommandBoutton(objControl, bolEnabled, True, False)
        Next
        If bolDoEvents Then Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Shows the label in front with strMsg, or hides it, then lets the form paint intDoEvents
    ''' times before the caller's work goes on.
    ''' </summary>
    Public Sub pShowMessageLabel(ByVal objForm As Form, ByVal objLabel As Label, ByVal bolShow As Boolean,
                                 ByVal strMsg As String, ByVal intDoEvents As Integer)
        objLabel.Text = strMsg
        objLabel.Visible = bolShow
        If bolShow Then objLabel.BringToFront()
        objForm.Refresh()
        For intCnt As Integer = 1 To intDoEvents
            Application.DoEvents()
        Next
    End Sub

    ''' <summary>
    ''' Restores (eGet) or saves (eSave) the form's Size, WindowState, Location, TopMost, Opacity,
    ''' BackColor, ForeColor and Font, each when its flag is set, in the program's settings folder.
    ''' </summary>
    Public Sub pGetSaveFormSetting(ByVal bolGet As eGetSave, ByVal objForm As Form, ParamArray bolSetting() As Boolean)
        Dim strFile As String = basFile.pAdd_PathFile(basFile.pGetPath2GalratecAppSettingExeRoute(),
                                                      basFile.pGetApp2RouteExecuteName() & "_" & objForm.Name & ".ini")
        Dim objEncoding As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift-JIS")
        Dim objProperty As PropertyDescriptor
        Dim intIdx As Integer

        If bolGet = eGetSave.eGet Then
            If File.Exists(strFile) = False Then Exit Sub
            For Each strLine As String In File.ReadAllLines(strFile, objEncoding)
                intIdx = Array.IndexOf(mFormSetting, strLine.Split(":"c)(0))
                If intIdx < 0 OrElse bolSetting(intIdx) = False Then Continue For
                objProperty = TypeDescriptor.GetProperties(objForm)(mFormSetting(intIdx))
                ' A window placed by the user keeps its place instead of the default one.
                If mFormSetting(intIdx) = "Location" Then objForm.StartPosition = FormStartPosition.Manual
                objProperty.SetValue(objForm, objProperty.Converter.ConvertFromInvariantString(strLine.Substring(strLine.IndexOf(":") + 1)))
            Next
        Else
            Dim lstLine As New List(Of String)
            For intIdx = 0 To mFormSetting.Length - 1
                If bolSetting(intIdx) = False Then Continue For
                objProperty = TypeDescriptor.GetProperties(objForm)(mFormSetting(intIdx))
                lstLine.Add(mFormSetting(intIdx) & ":" & objProperty.Converter.ConvertToInvariantString(objProperty.GetValue(objForm)))
            Next
            File.WriteAllLines(strFile, lstLine, objEncoding)
        End If
    End Sub

End Module
