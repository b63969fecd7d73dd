' Lets the user choose a question XML file and a .dap data file, either opening existing ones or
' naming a new data file, and starts the interview once both are set. The choices live in shared
' state: QueName, DataName, QueReady, DataReady and NewDataF. The start button and the file labels
' on FormStart are updated to match. The open menus put a dialog filter in txtFilter and a
' FileFormat before calling browseOpen, which uses FileFormat to decide whether the file becomes
' the question or the data file. btnStart_Click writes both paths to a config file and calls
' StartQue. The help menus open the help viewer through CreateProcess.
Imports System.IO

Partial Public Class formMain

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Windows CE process creation from coredll.dll. The BOOL inherit flag and the result are
    ''' declared as Integer, and the startup info is passed as a raw byte array.
    ''' </summary>
    Protected Declare Function CreateProcess Lib "coredll.dll" (ByVal imageName As String, ByVal cmdLine As String, ByVal lpProcessAttributes As IntPtr, ByVal lpThreadAttribues As IntPtr, ByVal boolInheritHandles As Integer, ByVal dwCreationFlags As Integer, ByVal lpEnviroment As IntPtr, ByVal lpCurrentDir As IntPtr, ByVal si() As Byte, ByVal pi As ProcessInfo) As Integer

    Private Sub FormMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Cursor.Current = Cursors.Default
            ' With AutoStart set, the open and new menu items on FormStart are disabled, so the
            ' file choices already made cannot be changed.
            If AutoStart = True Then
                FormStart.mnuNew.Enabled = False
                FormStart.mnuNewData.Enabled = False
                FormStart.mnuOpen.Enabled = False
                FormStart.mnuOpenData.Enabled = False
                FormStart.mnuOpenQue.Enabled = False
            End If

            ' NewDataF becomes True only when browseSave names a data file, so loading starts from
            ' the state of an opened, existing file.
            NewDataF = False
            ' The start button shows only when both a question file and a data file are ready.
            If QueReady = True And DataReady = True Then
                FormStart.btnStart.Visible = True
            Else
                FormStart.btnStart.Visible = False
            End If
        Catch ex As Exception
            Msg("Error when FormMain_Load" & ex.Message, False, True)
        End Try
    End Sub


    Sub mnuOpenQue_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuOpenQue.Click
        ' browseOpen reads this filter and FileFormat, so both must be set before it is called.
        txtFilter.Text = "Question files (*.XML)|*.XML;*.xml"
        FileFormat = ".xml"
        browseOpen()
    End Sub

    Sub mnuOpenData_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuOpenData.Click
        txtFilter.Text = "Data files (*.dap)|*.dap"
        FileFormat = ".dap"
        browseOpen()
    End Sub

    Sub mnuNewData_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuNewData.Click
        browseSave()
    End Sub

    Sub mnuExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuExit.Click
        ' Disposes FormStart, not this form.
        FormStart.Dispose()
    End Sub


    Sub btnStart_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnStart.Click
        Try
            Cursor.Current = Cursors.WaitCursor
            'if there is data before, set dataNo = 0
            DataNo = 0
            ' Gives MaxNoOfData + 1 empty slots, 0 to MaxNoOfData, and drops any answers left from an
            ' earlier interview.
            ReDim DataString(MaxNoOfData)
            Dim SW As IO.StreamWriter

            ' Writes two lines, the question path and then the data path, replacing earlier
            ' content. This happens before the question file is checked, so a missing path is
            ' still written.
            SW = New IO.StreamWriter("\My Documents\TSS\TSSPDACFG.txt")
            SW.WriteLine(QueName)
            SW.WriteLine(DataName)

            SW.Close()


            If File.Exists(QueName) = False Then
                MessageBox.Show("This Question File dose not exits; please choose again.")
                QueReady = False
            Else
                QueReady = True
            End If


            ' DataReady is set without checking the data file; a file named in browseSave may not
            ' exist yet.
            DataReady = True
            If QueReady = True And DataReady = True Then
                QuestionnaireStart = True
                ' Any exception from StartQue is caught below and reported through Msg.
                StartQue()
            End If
        Catch ex As Exception
            Msg("Error when btnStart_Click" & ex.Message, False, True)
        End Try
    End Sub

    Sub browseOpen()
        Try
            Dim fileExplorer As DialogResult
            Dim doHaveQin As Boolean = False

            ' txtFilter.Text stores different files types with filters such as "Text files (*.txt)|*.txt"
            OpenFileDialog1.Filter = txtFilter.Text
            OpenFileDialog1.InitialDirectory = "TSS"
            fileExplorer = OpenFileDialog1.ShowDialog()
            If (fileExplorer = DialogResult.OK) Then
                ' "\My Documents\TSS\survey.xml" splits into FileName "survey.xml" and FileDir
                ' "\My Documents\TSS\", with the trailing backslash kept so the two can be joined
                ' again.
                FileDir = OpenFileDialog1.FileName.Replace("/", "\")
                FileName = Mid(FileDir, InStrRev(FileDir, "\") + 1, Len(FileDir))
                FileDir = FileDir.Substring(0, FileDir.Length - FileName.Length)

                'check whether file name has "Qin" in it
                If InStr(FileName, "Qin", CompareMethod.Text) <> 0 Then
                    ' InStr is 1-based and Remove is 0-based, hence the -1. Only the first "Qin"
                    ' in any case is removed, so "surveyQin.xml" switches to "survey.xml" when
                    ' that file exists in the same folder.
                    If ((File.Exists(FileDir & FileName.Remove(InStr(FileName, "Qin", CompareMethod.Text) - 1, 3)))) Then
                        FileName = FileName.Remove(InStr(FileName, "Qin", CompareMethod.Text) - 1, 3)
                        doHaveQin = True
                    Else
                        Msg("You have selected a interview logic XML file, but the question text XML file is missing. See Help for more informaiton.", True, False)
                    End If
                End If

                'to see if all files have right format
                If InStr(FileName, "Qin", CompareMethod.Text) = 0 Or doHaveQin Then
                    If FileFormat = ".xml" Then
                        QinExists = False
                        'is this really a xml file?
                        Dim fileExt As String
                        ' A name with no dot makes LastIndexOf return -1, Substring throws, and
                        ' the Catch reports it. The extension compare ignores case.
                        fileExt = FileName.Substring(FileName.LastIndexOf("."))
                        If String.Compare(fileExt, ".xml", True) = 0 Then
                            QueName = FileDir & FileName
                            If FileFormat = ".xml" Then
                                If ((File.Exists(QueName))) Then
                                    Dim PosAt As Integer = QueName.LastIndexOf(".")
                                    Dim temp As String = QueName.Remove(PosAt, QueName.Length - PosAt)
                                    ' The label shows the full path without extension. From 30
                                    ' characters up it shows the first 30 plus "...", so a
                                    ' 30-character path gets "..." with nothing cut.
                                    If Len(temp) >= 30 Then
                                        FormStart.lblQue.Text = "Question: " & temp.Substring(0, 30) & "..."
                                    Else
                                        FormStart.lblQue.Text = "Question: " & temp
                                    End If
                                    QueReady = True
                                    If QueReady = True And DataReady = True Then
                                        FormStart.btnStart.Visible = True
                                    End If
                                    NewDataF = False
                                    FormStart.Show()
                                Else
                                    If Not (File.Exists(QueName)) Then
                                        Msg("The question XML file you selected dose not exist.", True, False)
                                    End If
                                End If
                            End If
                        Else
                            Msg(FileName & " is not a valid Question File.", True, False)
                        End If
                    End If
                    ' Separate from the XML check. FileFormat holds one value, so only one of the
                    ' two branches runs.
                    If FileFormat = ".dap" Then
                        Dim fileExt As String
                        fileExt = FileName.Substring(FileName.LastIndexOf("."))
                        If String.Compare(fileExt, ".dap", True) = 0 Then
                            DataName = FileDir & FileName
                            If FileFormat = ".dap" Then
                                If ((File.Exists(DataName))) Then
                                    Dim PosAt As Integer = DataName.LastIndexOf(".")
                                    Dim temp As String = DataName.Remove(PosAt, DataName.Length - PosAt)
                                    If Len(temp) >= 30 Then
                                        FormStart.lblData.Text = "Data: " & temp.Substring(0, 30) & "..."
                                    Else
                                        FormStart.lblData.Text = "Data: " & temp
                                    End If
                                    DataReady = True
                                    If FormStart.lblQue.Visible = True And DataReady = True Then
                                        FormStart.btnStart.Visible = True
                                    End If
                                    NewDataF = False
                                    FormStart.Show()
                                Else
                                    If FileFormat <> ".dap" Then
                                        Msg("Please select a data file with format DAP.", True, False)
                                    End If
                                    If Not (File.Exists(DataName)) Then
                                        Msg("The data file you selected dose not exist.", True, False)
                                    End If
                                End If
                            End If
                        Else
                            Msg(FileName & " is not a valid Data File.", True, False)
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            Msg("Error when browseOpen" & ex.Message, False, True)
        End Try
    End Sub

    Sub browseSave()
        Try
            ' txtFilterD.Text stores different files types with filters such as "Text files (*.txt)|*.txt"
            SaveFileDialog1.Filter = txtFilterD.Text
            Dim fileExplorer As DialogResult

            ' The save dialog opens in the question file's folder with its name filled in as a
            ' data file. "\My Documents\TSS\survey.xml" gives the folder "\My Documents\TSS" and
            ' the name "survey.dap".
            If QueName <> "" Then
                ' ChangeExtension replaces the last extension or adds one when there is none.
                Dim queFileName As String = IO.Path.ChangeExtension(QueName.Substring(QueName.LastIndexOf("\") + 1), ".dap")
                SaveFileDialog1.InitialDirectory = QueName.Remove(QueName.LastIndexOf("\"), QueName.Length - QueName.LastIndexOf("\"))
                SaveFileDialog1.FileName = queFileName
            End If
            fileExplorer = SaveFileDialog1.ShowDialog

            If (fileExplorer = DialogResult.OK) Then


                Dim ChosenName As String = SaveFileDialog1.FileName.Replace("/", "\")

                ' Any dot in the file name without a ".dap" ending, in any case, is refused, and
                ' DataName keeps its old value.
                If (InStr(Mid(ChosenName, InStrRev(ChosenName, "\") + 1), ".") <> 0) And ((ChosenName.EndsWith(".dap", StringComparison.OrdinalIgnoreCase) = False)) Then
                    MessageBox.Show("The Data File must in format .dap")
                Else
                    DataName = ChosenName
                    ' A chosen name with no dot gets ".dap" added, so "\My Documents\TSS\wave2"
                    ' becomes "\My Documents\TSS\wave2.dap".
                    If DataName.EndsWith(".dap", StringComparison.OrdinalIgnoreCase) = False Then
                        DataName = DataName & ".dap"
                    End If

                    ' A bare name without any backslash is placed in the default folder, so
                    ' "wave2.dap" becomes "\My Documents\TSS\wave2.dap".
                    If (InStr(DataName, "\") <= 0) Then
                        DataName = "\My Documents\TSS\" & DataName
                    End If


                    Dim PosAt As Integer = DataName.LastIndexOf(".")
                    Dim temp As String = DataName.Remove(PosAt, DataName.Length - PosAt)
                    ' The full label is set first, then overwritten with the 30-character form
                    ' below when the path is long.
                    FormStart.lblData.Text = "Data: " & temp

                    If Len(temp) >= 30 Then
                        FormStart.lblData.Text = "Data: " & temp.Substring(0, 30) & "..."
                    End If
                    DataReady = True
                    If QueReady = True And FormStart.lblData.Visible = True Then
                        FormStart.btnStart.Visible = True
                    End If

                    ' Marks the data file as newly named rather than opened, so later code can
                    ' tell the two apart.
                    NewDataF = True
                    FormStart.Show()
                End If
            End If
        Catch ex As Exception
            Msg("Error when browseSave" & ex.Message, False, True)
        End Try
    End Sub

    'These mnu procedures added to pass calls for help
    Private Sub mnuContents_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuContents.Click
        Dim pinfo As New ProcessInfo()
        ' Bounds 0 to 128 give 129 zeroed bytes passed as the startup info.
        Dim saPtr(128) As Byte

        ' The result is ignored, so a failed launch shows nothing to the user.
        CreateProcess("peghelp.exe", "The Survey System PDA.htm", IntPtr.Zero, IntPtr.Zero, 0, 0, IntPtr.Zero, IntPtr.Zero, saPtr, pinfo)
    End Sub

    Private Sub mnuOverview_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuOverview.Click
        Dim pinfo As New ProcessInfo()
        Dim saPtr(128) As Byte

        ' The part after "#" names the section of the help page to open. Each help item differs
        ' only in this anchor.
        CreateProcess("peghelp.exe", "The Survey System PDA.htm#Overview", IntPtr.Zero, IntPtr.Zero, 0, 0, IntPtr.Zero, IntPtr.Zero, saPtr, pinfo)
    End Sub

    Private Sub mnuGetStartClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuGetStart.Click
        Dim pinfo As New ProcessInfo()
        Dim saPtr(128) As Byte

        CreateProcess("peghelp.exe", "The Survey System PDA.htm#Getting_Started", IntPtr.Zero, IntPtr.Zero, 0, 0, IntPtr.Zero, IntPtr.Zero, saPtr, pinfo)
    End Sub

    Private Sub mnuAbout_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuAbout.Click
        Dim pinfo As New ProcessInfo()
        Dim saPtr(128) As Byte

        ' The About item opens the contact section of the same help page.
        CreateProcess("peghelp.exe", "The Survey System PDA.htm#Contacting_Us", IntPtr.Zero, IntPtr.Zero, 0, 0, IntPtr.Zero, IntPtr.Zero, saPtr, pinfo)
    End Sub

End Class
