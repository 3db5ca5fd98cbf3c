' Holds the uninstall record that both stages share. LoadSetupList fills CurrentSetup from the
' list file in the q_AppPth(True) folder, and SaveSetupList writes the record into TempFolder. The
' file is four Shift-JIS lines in this order: Kind, qAppId, qAppNme, qAppFol. On an exception,
' both functions return False and pass the VB Err number and text out through their ByRef
' arguments.
Imports System.IO
Imports System.Text


Module SetupConfig

    ''' <summary>
    ''' Main acts only on a Kind of "-" (start the uninstall) or "e" (perform it); any other value
    ''' does nothing.
    ''' </summary>
    Public Structure SuuStr
        Public Kind As String
        Public qAppId As String
        Public qAppNme As String
        Public qAppFol As String
    End Structure
    ''' <summary>
    ''' LoadSetupList is the only code that fills this, so it must succeed before SaveSetupList or
    ''' the launcher reads it.
    ''' </summary>
    Public CurrentSetup As SuuStr

    ' The fixed temp folder of the first stage. Where a drive letter is no folder (Mono on Linux),
    ' ProgramWaTmp under the user's temp folder.
    Public ReadOnly TempFolder As String = If(Path.DirectorySeparatorChar = "\"c, "C:\ProgramWaTmp\",
        q_AddYen(Path.Combine(Path.GetTempPath(), "ProgramWaTmp")))


    Public Function LoadSetupList(ByRef nRetErr As Integer, ByRef qRetErr As String) As Boolean
        Dim bRet As Boolean = False
        Dim bExist As Boolean = False
        Dim qLstFil As String = ""

        qLstFil = q_AppPth(True) & ListFileName

        ' Returns False without touching nRetErr or qRetErr when b_Dir1 fails or the file is
        ' absent, so the caller keeps its own initial values.
        If Not b_Dir1(qLstFil, bExist, 0, "") Then
        Else
            If Not bExist Then
            Else
                Try
                    Using sr As StreamReader = New StreamReader(qLstFil, Encoding.GetEncoding("sjis"))
                        With sr
                            ' A file shorter than four lines leaves the missing fields Nothing,
                            ' because ReadLine returns Nothing at the end of the stream.
                            CurrentSetup.Kind = .ReadLine
                            CurrentSetup.qAppId = .ReadLine
                            CurrentSetup.qAppNme = .ReadLine
                            CurrentSetup.qAppFol = .ReadLine
                        End With
                    End Using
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
        LoadSetupList = bRet
    End Function


    Public Function SaveSetupList(ByRef nRetErr As Integer, ByRef qRetErr As String) As Boolean
        Dim bRet As Boolean = False
        Dim qSavFil As String = ""

        qSavFil = q_AddYen(TempFolder) & ListFileName
        Try
            Dim sw As StreamWriter = New StreamWriter(
                qSavFil, False, Encoding.GetEncoding("shift_jis"))
            With sw
                ' Kind is written as "e" whatever was read, so loading this file later selects the
                ' uninstall branch of Main.
                .WriteLine("e")
                .WriteLine(CurrentSetup.qAppId)
                .WriteLine(CurrentSetup.qAppNme)
                .WriteLine(CurrentSetup.qAppFol)

                .Close()
                .Dispose()
            End With
        Catch ex As Exception
            With Err()
                nRetErr = .Number
                qRetErr = .Description
            End With
            Exit Function
        End Try

        bRet = True
        SaveSetupList = bRet
    End Function

End Module
