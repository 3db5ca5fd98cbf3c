' The program's own message box: the kind's icon and buttons, the message, and a time limit.
Class MessageDialog
    Inherits Form

    Private WithEvents tmrClose As New Timer


    ' nKind 1: information (OK), 2: question (Yes/No), 3: warning (OK), 4: error (OK).
    ' Returns 1 for OK or Yes, 2 for No, 0 when the window was closed or nSec ran out.
    Public Shared Function n_MsgBox(ByVal nKind As Integer, ByVal qMsg As String, ByVal qTtl As String,
                                    ByVal nSec As Integer, ByVal bTop As Boolean) As Integer
        Using frm As New MessageDialog(nKind, qMsg, qTtl, nSec, bTop)
            Select Case frm.ShowDialog()
                Case DialogResult.OK, DialogResult.Yes
                    n_MsgBox = 1
                Case DialogResult.No
                    n_MsgBox = 2
                Case Else
                    n_MsgBox = 0
            End Select
        End Using
        ' Takes the closed window off the screen before the caller goes on; Mono leaves it there
        ' until messages are processed again.
        Application.DoEvents()
    End Function


    Private Sub New(ByVal nKind As Integer, ByVal qMsg As String, ByVal qTtl As String,
                    ByVal nSec As Integer, ByVal bTop As Boolean)
        Dim picIcon As New PictureBox
        Dim lblMsg As New Label
        Dim btnLst As New List(Of Button)

        Text = qTtl
        TopMost = bTop
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen

        Select Case nKind
            Case 1
                picIcon.Image = SystemIcons.Information.ToBitmap
            Case 2
                picIcon.Image = SystemIcons.Question.ToBitmap
            Case 3
                picIcon.Image = SystemIcons.Warning.ToBitmap
            Case Else
                picIcon.Image = SystemIcons.Error.ToBitmap
        End Select
        picIcon.SetBounds(16, 16, 32, 32)
        Controls.Add(picIcon)

        lblMsg.Text = qMsg
        lblMsg.AutoSize = True
        lblMsg.Location = New Point(64, 16)
        Controls.Add(lblMsg)

        If nKind = 2 Then
            btnLst.Add(New Button With {.Text = "はい(&Y)", .DialogResult = DialogResult.Yes})
            btnLst.Add(New Button With {.Text = "いいえ(&N)", .DialogResult = DialogResult.No})
        Else
            btnLst.Add(New Button With {.Text = "OK", .DialogResult = DialogResult.OK})
        End If
        AcceptButton = btnLst(0)
        CancelButton = btnLst(btnLst.Count - 1)

        ' Wide and tall enough for the whole message and the buttons, which stand at the bottom right.
        ClientSize = New Size(Math.Max(lblMsg.PreferredWidth + 80, btnLst.Count * 96 + 16),
                              Math.Max(lblMsg.PreferredHeight, 32) + 80)
        For nCnt As Integer = 0 To btnLst.Count - 1
            btnLst(nCnt).SetBounds(ClientSize.Width - (btnLst.Count - nCnt) * 96, ClientSize.Height - 40, 88, 28)
            Controls.Add(btnLst(nCnt))
        Next

        tmrClose.Interval = nSec * 1000
        tmrClose.Start()
    End Sub


    Private Sub tmrClose_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrClose.Tick
        tmrClose.Stop()
        Close()
    End Sub

End Class
