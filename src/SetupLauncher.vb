''' <summary>
''' Runs an uninstall in two stages, chosen by the Kind that LoadSetupList reads. With Kind "-" it
''' asks the user to confirm, copies its own exe and a list file marked "e" into TempFolder, and
''' starts that copy. With Kind "e" it deletes the application folder, the shortcuts, the registry
''' settings and its list file. Errors are shown in dialogs using the nRetErr and qRetErr left by
''' the helper that failed, and every path ends in Application.Exit and End.
''' </summary>
Module SetupLauncher

    Public Const ExeFileName As String = "setuu.exe"
    Public Const ListFileName As String = "setuu.lst"

    Public Sub Main()
        Dim nRetErr As Integer = 0
        Dim qRetErr As String = ""

        Application.EnableVisualStyles()

        ' If the list file is missing, nRetErr stays 0 and qRetErr stays empty, so this dialog
        ' shows code 0 with no text.
        If Not LoadSetupList(nRetErr, qRetErr) Then
            q0Msg = "ファイルエラーがありました。" & vbCrLf & vbCrLf &
                "エラー内容(" & nRetErr.ToString & ")： " & qRetErr & vbCrLf & vbCrLf &
                "お手数をおかけいたしますが、一度終了し、問題を解決してください。"
            q0Ttl = "■ ファイルエラー ■"
            n0Dmy = MessageDialog.n_MsgBox(4, q0Msg, q0Ttl, 30, True)
        Else
            Select Case CurrentSetup.Kind
                Case "-"
                    ' a_DelTmp runs on TempFolder before the user is asked, so it happens even if
                    ' the uninstall is declined.
                    Call a_DelTmp(TempFolder)

                    q0Msg = CurrentSetup.qAppNme & "を、アンインストールしてもよろしいですか？"
                    q0Ttl = "■ アンインストール ■"
                    ' Only a return of 1 from this dialog goes on to bZza_SuuPre.
                    If MessageDialog.n_MsgBox(2, q0Msg, q0Ttl, 30, True) = 1 Then
                        If Not bZza_SuuPre(nRetErr, qRetErr) Then
                            q0Msg = "アンインストール処理途中で エラーがありました。" & vbCrLf & vbCrLf &
                                "エラー内容（" & nRetErr.ToString & "）：" & qRetErr & vbCrLf & vbCrLf &
                                "エラー対策を行い、再度処理を実行してください。"
                            q0Ttl = "■ アンインストール ■"
                            n0Dmy = MessageDialog.n_MsgBox(4, q0Msg, q0Ttl, 30, True)
                        End If
                    End If
                Case "e"
                    If Not bZza_SuuUnistall(nRetErr, qRetErr) Then
                        q0Msg = "アンインストール処理途中で エラーがありました。" & vbCrLf & vbCrLf &
                            "エラー内容（" & nRetErr.ToString & "）：" & qRetErr & vbCrLf & vbCrLf &
                            "エラー対策を行い、再度処理を実行してください。"
                        q0Ttl = "■ アンインストール ■"
                        n0Dmy = MessageDialog.n_MsgBox(4, q0Msg, q0Ttl, 30, True)
                    End If
            End Select
        End If

        Application.Exit()
        End
    End Sub

    Private Function bZza_SuuPre(ByRef nRetErr As Integer, ByRef qRetErr As String) As Boolean
        Dim bRet As Boolean = False
        Dim qMotFil As String = q_AppPth(True) & ExeFileName
        Dim qSavFil As String = q_AddYen(TempFolder) & ExeFileName

        ' Each step runs only if the previous one succeeded; the first failure skips the rest and
        ' returns False, with the error left by that helper.
        If Not b_FolMak(TempFolder, nRetErr, qRetErr) Then
        Else
            If Not b_FilCpy(True, qMotFil, qSavFil, nRetErr, qRetErr) Then
            Else
                ' setuu.lst lands next to the copied exe in TempFolder, with Kind "e".
                If Not SaveSetupList(nRetErr, qRetErr) Then
                Else
                    Call a_Sleep(3.0!)
                    Try
                        ' The copy runs on its own; this stage returns True without waiting, and
                        ' Main then ends.
                        Process.Start(qSavFil)
                    Catch ex As Exception
                        With Err()
                            nRetErr = .Number
                            qRetErr = .Description
                        End With
                        Exit Function
                    End Try

                    bRet = True
                End If
            End If
        End If
        bZza_SuuPre = bRet
    End Function

    Private Function bZza_SuuUnistall(ByRef nRetErr As Integer, ByRef qRetErr As String) As Boolean
        Dim bRet As Boolean = False
        Dim nErrCnt As Integer = 0
        Dim qFolPth As String = ""
        Dim qFilPth As String = ""

        Call a_Sleep(1.0!)

        With CurrentSetup
            ' A failure to delete the application folder is the only way this function returns
            ' False; a failed shortcut deletion is counted, and registry and list file errors are
            ' ignored.
            If Not b_FolDel(.qAppFol, nRetErr, qRetErr) Then
            Else
                '　ショートカットの削除
                qFolPth = System.Environment.GetFolderPath(Environment.SpecialFolder.StartMenu)
                qFilPth = q_AddYen(qFolPth) & CurrentSetup.qAppNme & ".lnk"
                ' A failed deletion overwrites nRetErr and qRetErr but only raises nErrCnt; for
                ' example, one failure among the three shortcuts gives nErrCnt = 1 and the warning
                ' dialog, yet the function still returns True.
                If Not b_FilDel(qFilPth, nRetErr, qRetErr) Then
                    nErrCnt += 1
                End If

                qFilPth = q_AddYen(qFolPth) & CurrentSetup.qAppNme & "アンインストール.lnk"
                If Not b_FilDel(qFilPth, nRetErr, qRetErr) Then
                    nErrCnt += 1
                End If

                qFolPth = System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
                qFilPth = q_AddYen(qFolPth) & CurrentSetup.qAppNme & ".lnk"
                If Not b_FilDel(qFilPth, nRetErr, qRetErr) Then
                    nErrCnt += 1
                End If

                'レジストリーの削除
                'ソフトごとに設定している、初期設定用のreg
                Try
                    'HKEY_CURRENT_USER\Software\VB and VBA Program Settings
                    Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(
                        "Software\VB and VBA Program Settings\" & CurrentSetup.qAppId)
                Catch ex As Exception
                    'なにもしない
                End Try

                ' The list file is deleted last, and its result is discarded, so it never changes
                ' nErrCnt.
                qFilPth = q_AppPth(True) & ListFileName
                b0Dmy = b_FilDel(qFilPth, nRetErr, qRetErr)

                ' nErrCnt alone picks dialog kind 1 for full success or kind 3 for partial
                ' success.
                If nErrCnt = 0 Then
                    q0Msg = "アンインストールは無事完了しました。"
                    q0Ttl = "■ アンインストール ■"
                    n0Dmy = MessageDialog.n_MsgBox(1, q0Msg, q0Ttl, 30, True)
                Else
                    q0Msg = "一部エラーがありましたが、ほぼアンインストールできました。"
                    q0Ttl = "■ アンインストール ■"
                    n0Dmy = MessageDialog.n_MsgBox(3, q0Msg, q0Ttl, 30, True)
                End If
                bRet = True
            End If
        End With
        bZza_SuuUnistall = bRet
    End Function

End Module
