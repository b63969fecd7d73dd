' Shows a start-up form that collects an interviewer ID and a web-connection choice before the
' survey questions begin. On load, the form shows the ID controls only when
' GlobalPDATSS.FileInfo.RecordDate is True, and shows a shortened server URL with a checkbox only
' when GlobalPDATSS.Connect is True. OK stores the trimmed ID and may switch Connect off. It then
' disposes the form through GlobalPDATSS.InterviewerIDF and hands control to QuesDisplay.NextQue
' for the question at ShowNo(ShowNoIndex). The help menu items start the device help viewer
' through a native CreateProcess call.
Imports System.Runtime.InteropServices


Public Class FormInterviewerID

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Platform invoke into coredll.dll, the Windows CE system library; the startup information is
    ''' passed as a raw byte buffer, and a ProcessInfo object is passed for the process details.
    ''' </summary>
    <DllImport("coredll.dll")> Protected Shared Function CreateProcess(ByVal imageName As String, _
   ByVal cmdLine As String, ByVal lpProcessAttributes As IntPtr, ByVal lpThreadAttribues As IntPtr, _
   ByVal boolInheritHandles As Int32, ByVal dwCreationFlags As Int32, ByVal lpEnviroment As IntPtr, _
   ByVal lpCurrentDir As IntPtr, ByVal si As Byte(), ByVal pi As ProcessInfo) As Integer
    End Function

    ''' <summary>
    ''' Selecting all the text lets a new ID replace the old one as soon as typing starts; the input
    ''' panel is enabled while the box has focus and disabled again in txtID_LostFocus.
    ''' </summary>
    Private Sub txtID_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtID.GotFocus
        Try
            txtID.SelectAll()
            InputPanel1.Enabled = True

        Catch ex As Exception
            GlobalPDATSS.Msg("Error when txtID_GotFocus " & ex.Message(), False, True)
        End Try
    End Sub

    Private Sub txtID_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtID.LostFocus
        Try
            InputPanel1.Enabled = False
        Catch ex As Exception
            GlobalPDATSS.Msg("Error when lblID_LostFocus " & ex.Message(), False, True)
        End Try

    End Sub

    ''' <summary>
    ''' Clicking the form background moves focus off txtID, which fires its LostFocus handler and so
    ''' disables the input panel.
    ''' </summary>
    Private Sub myBase_GetFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Click
        MyBase.Focus()
    End Sub

    Public Sub btnOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnOK.Click

        Try
            Cursor.Current = Cursors.WaitCursor

            ' An ID is required only when RecordDate is True; an empty or all-blank entry shows a
            ' message, restores the cursor and returns with the form still open.
            If GlobalPDATSS.FileInfo.RecordDate = True Then
                If txtID.Text.Trim <> "" Then
                    GlobalPDATSS.InterviewerID = txtID.Text.Trim()
                Else
                    MessageBox.Show("Please enter your interviewee ID. ")
                    Cursor.Current = Cursors.Default
                    Return
                End If
            End If

            ' An unchecked box sets Connect to False; a checked box leaves the current Connect
            ' value unchanged.
            If chbURL.Checked = False Then GlobalPDATSS.Connect = False 'Will not connect to the web in the PDA mode
            ' The form is disposed before NextQue runs so the question display follows it; both
            ' catch blocks repeat these two steps, so an error is reported but the survey still
            ' advances.
            GlobalPDATSS.InterviewerIDF.Dispose()
            QuesDisplay.NextQue(GlobalPDATSS.ShowNo(GlobalPDATSS.ShowNoIndex))

        Catch ex As System.Net.WebException
            MessageBox.Show("Cannot connect. Data file will be saved in your PDA.")
            GlobalPDATSS.InterviewerIDF.Dispose()
            QuesDisplay.NextQue(GlobalPDATSS.ShowNo(GlobalPDATSS.ShowNoIndex))

        Catch ex As Exception
            GlobalPDATSS.Msg(ex.Message, True, True)
            GlobalPDATSS.InterviewerIDF.Dispose()
            QuesDisplay.NextQue(GlobalPDATSS.ShowNo(GlobalPDATSS.ShowNoIndex))
        End Try

    End Sub

    Public Sub btnClear_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnClear.Click
        txtID.Text = ""
        txtID.Focus()
    End Sub

    Public Sub mnuExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuExit.Click
        ' Exit disposes this form and, when it exists, the start form as well.
        GlobalPDATSS.InterviewerIDF.Dispose()
        If GlobalPDATSS.FormStart IsNot Nothing Then GlobalPDATSS.FormStart.Dispose()

    End Sub

    Private Sub FormInterviewerID_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Cursor.Current = Cursors.Default
        ' Hiding the label, text box and Clear button matches btnOK_Click, which skips the ID
        ' check in the same case.
        If GlobalPDATSS.FileInfo.RecordDate = False Then
            lblID.Visible = False
            txtID.Visible = False
            btnClear.Visible = False
        End If

        lblURL.Text = GlobalPDATSS.URLString

        If GlobalPDATSS.Connect = True Then
            chbURL.Checked = True
            If GlobalPDATSS.URLString.IndexOf("/cgi-bin") > 0 Then
                lblURL.Text = GlobalPDATSS.URLString.Substring(0, GlobalPDATSS.URLString.IndexOf("/cgi-bin"))
            End If
            ' This check is case-sensitive and cuts the full URLString again, so when both markers
            ' are present, this result replaces the "/cgi-bin" one.
            If GlobalPDATSS.URLString.IndexOf("/SSWEB9.EXE") > 0 Then
                lblURL.Text = GlobalPDATSS.URLString.Substring(0, GlobalPDATSS.URLString.IndexOf("/SSWEB9.EXE"))
            End If
        Else
            chbURL.Visible = False
            lblURL.Visible = False
        End If
        If GlobalPDATSS.FileInfo.RecordDate = True Then
            txtID.Focus()
        End If

        ' The input panel is enabled on load even when the ID box is hidden.
        InputPanel1.Enabled = True

    End Sub

    Public Sub btnConnect_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        Try
            Dim strResults As String
            Dim intReturn As Integer
            Dim mUri As New System.Uri("http://test.datacollect.example/cgi-bin/ssweb9.exe?f=site_test+BIAM1v+6+7+1541")
            Dim myWebRequest As System.Net.WebRequest
            myWebRequest = System.Net.WebRequest.Create(mUri)

            ' Sending the HTTP request to the Web site.
            ' You can also use HttpWebRequest.BeginGetResponse and HttpWebRequest.EndGetResponse
            ' to make this request asynchronously.
            myWebRequest.Method = "GET"
            myWebRequest.Timeout = 6000

            Dim myWebResponse As System.Net.WebResponse = myWebRequest.GetResponse()
            Dim myReader As New System.IO.StreamReader(myWebResponse.GetResponseStream())
            strResults = myReader.ReadToEnd()
            intReturn = 1

        Catch ex As Exception
            MessageBox.Show(ex.ToString())
        End Try
    End Sub

    Private Sub mnuContents_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuContents.Click
        ' New Byte(128) gives 129 bytes (indices 0 to 128) for the startup buffer; each help item
        ' opens the same help file, and only the anchor after "#" differs.
        Dim si As Byte() = New Byte(128) {}
        Dim pi As New ProcessInfo()

        CreateProcess("peghelp.exe", "The Survey System PDA.htm", _
                      IntPtr.Zero, IntPtr.Zero, 0, 0, IntPtr.Zero, IntPtr.Zero, si, pi)
    End Sub

    Private Sub mnuOverview_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuOverview.Click

        Dim si As Byte() = New Byte(128) {}
        Dim pi As New ProcessInfo()
        CreateProcess("peghelp.exe", "The Survey System PDA.htm#Overview", _
                      IntPtr.Zero, IntPtr.Zero, 0, 0, IntPtr.Zero, IntPtr.Zero, si, pi)

    End Sub

    Private Sub mnuGetStartClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuGetStart.Click
        Dim si As Byte() = New Byte(128) {}
        Dim pi As New ProcessInfo()
        CreateProcess("peghelp.exe", "The Survey System PDA.htm#Getting_Started", _
                      IntPtr.Zero, IntPtr.Zero, 0, 0, IntPtr.Zero, IntPtr.Zero, si, pi)

    End Sub

    Private Sub mnuAbout_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuAbout.Click
        Dim si As Byte() = New Byte(128) {}
        Dim pi As New ProcessInfo()
        CreateProcess("peghelp.exe", "The Survey System PDA.htm#Contacting_Us", _
                      IntPtr.Zero, IntPtr.Zero, 0, 0, IntPtr.Zero, IntPtr.Zero, si, pi)

    End Sub

    Private Sub Label2_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub Label2_ParentChanged_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblURL.ParentChanged

    End Sub
End Class
