''' <summary>
''' Ends a survey session: loading resets the cursor and records the finish time in timeFinish. The
''' Continue button, the Change button and the Exit menu each save the data through one of two
''' routines, chosen by Connect: WriteToServer when Connect is true, otherwise WriteDatafile. The
''' three handlers pass 1, 2 and 3, and that number is the only difference between them. The help
''' menu items start peghelp.exe through the native CreateProcess in coredll.dll, each opening the
''' same help page at a different anchor.
''' </summary>
Public Class FormFinish
    ''' <summary>
    ''' The ProcessInfo class is passed by value, which hands the native call a reference to the
    ''' object; ProcessInfo uses sequential layout so its four fields line up with the native
    ''' structure.
    ''' </summary>
    Protected Declare Function CreateProcess Lib "coredll.dll" (ByVal imageName As String, ByVal cmdLine As String, ByVal lpProcessAttributes As IntPtr, ByVal lpThreadAttribues As IntPtr, ByVal boolInheritHandles As Int32, ByVal dwCreationFlags As Int32, ByVal lpEnviroment As IntPtr, ByVal lpCurrentDir As IntPtr, ByVal si() As Byte, ByVal pi As ProcessInfo) As Int32

    Private Sub FormFinish_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            ' Starts with the normal pointer, because the save handlers below switch to the wait
            ' cursor.
            Cursor.Current = Cursors.Default

            ' TimeOfDay gives only the clock time, not the date.
            timeFinish = TimeOfDay

            ' In AutoStart mode the Change button is both hidden and disabled, so only Continue
            ' and Exit can save.
            If AutoStart Then
                btnChange.Visible = False
                btnChange.Enabled = False
            End If
        Catch ex As Exception
            ' A failure during load is reported through Msg instead of stopping the form from
            ' opening.
            Msg("Error when FormFinish_Load" + ex.Message, False, True)
        End Try
    End Sub

    Private Sub btnContinue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnContinue.Click
        Cursor.Current = Cursors.WaitCursor
        If Connect Then
            WriteToServer(1)
        Else
            WriteDatafile(1)
        End If

    End Sub

    Private Sub btnChange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChange.Click

        Cursor.Current = Cursors.WaitCursor
        'save the data
        If Connect Then
            WriteToServer(2)

        Else
            WriteDatafile(2)

        End If

    End Sub

    Public Sub mnuExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuExit.Click
        If Connect Then
            WriteToServer(3)
        Else
            WriteDatafile(3)
        End If

    End Sub

    Private Sub mnuContents_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuContents.Click
        ' New Byte(128) allocates 129 bytes, because VB takes the number as the upper bound. The
        ' process handles written to pi are not read afterwards.
        Dim ss() As Byte = New Byte(128) {}
        Dim pi As New ProcessInfo
        ' The second argument names the help page; the menu items below add an anchor such as
        ' #Overview to open a particular section.
        CreateProcess("peghelp.exe", "The Survey System PDA.htm", IntPtr.Zero, IntPtr.Zero, 0, 0, IntPtr.Zero, IntPtr.Zero, ss, pi)
    End Sub

    Private Sub mnuOverview_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuOverview.Click
        Dim ss() As Byte = New Byte(128) {}
        Dim pi As New ProcessInfo
        CreateProcess("peghelp.exe", "The Survey System PDA.htm#Overview", IntPtr.Zero, IntPtr.Zero, 0, 0, IntPtr.Zero, IntPtr.Zero, ss, pi)
    End Sub

    Private Sub mnuGetStartClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuGetStart.Click
        Dim ss() As Byte = New Byte(128) {}
        Dim pi As New ProcessInfo
        CreateProcess("peghelp.exe", "The Survey System PDA.htm#Getting_Started", IntPtr.Zero, IntPtr.Zero, 0, 0, IntPtr.Zero, IntPtr.Zero, ss, pi)
    End Sub

    Private Sub mnuAbout_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuAbout.Click
        Dim ss() As Byte = New Byte(128) {}
        Dim pi As New ProcessInfo
        CreateProcess("peghelp.exe", "The Survey System PDA.htm#Contacting_Us", IntPtr.Zero, IntPtr.Zero, 0, 0, IntPtr.Zero, IntPtr.Zero, ss, pi)
    End Sub

    Private Sub mnuSystem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSystem.Click

    End Sub


End Class
