' Each job through setuu.exe started under mono as a user starts it, with a HOME and TMPDIR of its
' own, its dialogs answered with keys from xdotool: run under xvfb-run.
Public Class SetupTests

    Private ReadOnly qTop As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    Private ReadOnly qApp As String = Path.Combine(qTop, "app")
    Private ReadOnly qLnk As String = Path.Combine(qTop, "Desktop", "テスト.lnk")
    Private ReadOnly qKey As String = Path.Combine(qTop, ".mono/registry/CurrentUser/software/vb and vba program settings/testapp")
    Private ReadOnly qTmp As String = Path.Combine(qTop, "tmp", "ProgramWaTmp")

    ' The application folder holding setuu.exe and, unless qKind is Nothing, a list of that kind
    ' and folder; a desktop shortcut and a registry key of the application.
    Private Function Start(ByVal qKind As String, ByVal qFol As String) As Process
        Dim psi As New ProcessStartInfo("mono", Path.Combine(qApp, "setuu.exe")) With {.UseShellExecute = False}

        Directory.CreateDirectory(qApp)
        Directory.CreateDirectory(qKey)
        Directory.CreateDirectory(Path.GetDirectoryName(qTmp))
        Directory.CreateDirectory(Path.GetDirectoryName(qLnk))
        File.WriteAllText(qLnk, "")
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "setuu.exe"), Path.Combine(qApp, "setuu.exe"), True)
        If qKind IsNot Nothing Then
            File.WriteAllLines(Path.Combine(qApp, "setuu.lst"), {qKind, "testapp", "テスト", qFol}, Encoding.GetEncoding("shift_jis"))
        End If
        psi.EnvironmentVariables("HOME") = qTop
        psi.EnvironmentVariables("TMPDIR") = Path.GetDirectoryName(qTmp)
        Start = Process.Start(psi)
    End Function

    ' Presses qKey in the first dialog that shows: Return for OK, y for Yes, n for No.
    Private Shared Function Press(ByVal qKey As String) As Process
        Press = Process.Start("xdotool", "search --sync --onlyvisible --name ""^OK$|\(&Y\)$"" windowfocus %1 key " & qKey)
    End Function

    Private Sub Answer(ByVal p As Process, ByVal qKey As String)
        Assert.True(Press(qKey).WaitForExit(40000))
        Assert.True(p.WaitForExit(40000))
    End Sub

    Private Function Untouched() As Boolean
        Untouched = File.Exists(Path.Combine(qApp, "setuu.exe")) AndAlso File.Exists(qLnk) AndAlso Directory.Exists(qKey)
    End Function

    Private Sub AssertRemoved()
        Assert.False(Directory.Exists(qApp))
        Assert.False(File.Exists(qLnk))
        Assert.False(Directory.Exists(qKey))
    End Sub


    <Fact>
    Public Sub SecondStageRemovesTheApplication()
        Answer(Start("e", qApp), "Return")
        AssertRemoved()
    End Sub

    <Fact>
    Public Sub FirstStageOnYesStartsItsCopyAndOnNoChangesNothing()
        Answer(Start("-", qApp), "n")
        Assert.True(Untouched())
        Assert.False(File.Exists(Path.Combine(qTmp, "setuu.exe")))

        Answer(Start("-", qApp), "y")
        ' The copy in the temp folder has removed everything before it says it finished.
        Assert.True(Press("Return").WaitForExit(40000))
        AssertRemoved()
        Assert.True(File.Exists(Path.Combine(qTmp, "setuu.exe")))
        Assert.False(File.Exists(Path.Combine(qTmp, "setuu.lst")))
    End Sub

    <Fact>
    Public Sub NoListRemovesNothing()
        Answer(Start(Nothing, qApp), "Return")
        Assert.True(Untouched())
    End Sub

    <Fact>
    Public Sub FolderThatCannotBeRemovedLeavesShortcutAndKey()
        Answer(Start("e", ""), "Return")
        Assert.True(Untouched())
    End Sub


    <Fact>
    Public Sub DialogClosesByItselfAndAnswersZero()
        Assert.Equal(0, MessageDialog.n_MsgBox(1, "x", "t", 1, True))
    End Sub

    <Fact>
    Public Sub DialogYesAnswersOne()
        Press("y")
        Assert.Equal(1, MessageDialog.n_MsgBox(2, "x", "t", 30, True))
    End Sub

End Class
