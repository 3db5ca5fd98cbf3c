''' <summary>
''' Helpers for the setup launcher that build paths under the application folder and wrap file and
''' folder operations. Each b_ function returns True on success; if the operation throws, it returns
''' False and puts the VB Err number and description in its ByRef error arguments. Callers then
''' decide what to report.
''' </summary>
Module SetupCommon

    ' Shared by every message in SetupLauncher.
    Public q0Msg As String = ""
    Public q0Ttl As String = ""
    Public n0Dmy As Integer = 0
    Public b0Dmy As Boolean = False


    ''' <summary>
    ''' With bYen set, the path gets a trailing separator, so a file name can be appended directly.
    ''' </summary>
    Public Function q_AppPth(ByVal bYen As Boolean) As String
        Dim qRet As String = Application.StartupPath

        If bYen Then
            qRet = q_AddYen(qRet)
        End If
        q_AppPth = qRet
    End Function


    Public Function q_AddYen(ByVal qPth As String) As String
        ' For example, "/opt/app" becomes "/opt/app/", while "/opt/app/" is returned unchanged.
        If qPth.EndsWith(Path.DirectorySeparatorChar) Then
            q_AddYen = qPth
        Else
            q_AddYen = qPth & Path.DirectorySeparatorChar
        End If
    End Function


    ''' <summary>
    ''' bExist reports only whether a file exists at qPth. The result is False only when the check
    ''' throws, and bExist then keeps its previous value.
    ''' </summary>
    Public Function b_Dir1(ByVal qPth As String, ByRef bExist As Boolean,
                           ByRef nRetErr As Integer, ByRef qRetErr As String) As Boolean
        Try
            bExist = File.Exists(qPth)
        Catch ex As Exception
            ' Inside a Catch block, VB fills Err from the caught exception, so Number and
            ' Description describe this failure.
            With Err()
                nRetErr = .Number
                qRetErr = .Description
            End With
            ' Leaving early keeps the default return value False.
            Exit Function
        End Try
        b_Dir1 = True
    End Function


    Public Function b_FolMak(ByVal qFol As String, ByRef nRetErr As Integer, ByRef qRetErr As String) As Boolean
        Try
            If Not Directory.Exists(qFol) Then
                Directory.CreateDirectory(qFol)
            End If
        Catch ex As Exception
            With Err()
                nRetErr = .Number
                qRetErr = .Description
            End With
            Exit Function
        End Try
        b_FolMak = True
    End Function


    Public Function b_FilCpy(ByVal bOverwrite As Boolean, ByVal qFrom As String, ByVal qTo As String,
                             ByRef nRetErr As Integer, ByRef qRetErr As String) As Boolean
        Try
            ' When bOverwrite is False, an existing target makes the copy throw, so the function
            ' returns False.
            File.Copy(qFrom, qTo, bOverwrite)
        Catch ex As Exception
            With Err()
                nRetErr = .Number
                qRetErr = .Description
            End With
            Exit Function
        End Try
        b_FilCpy = True
    End Function


    Public Function b_FolDel(ByVal qFol As String, ByRef nRetErr As Integer, ByRef qRetErr As String) As Boolean
        Try
            ' A missing folder throws here and gives False, unlike b_FilDel, which returns True
            ' for a missing file.
            Directory.Delete(qFol, True)
        Catch ex As Exception
            With Err()
                nRetErr = .Number
                qRetErr = .Description
            End With
            Exit Function
        End Try
        b_FolDel = True
    End Function


    Public Function b_FilDel(ByVal qFil As String, ByRef nRetErr As Integer, ByRef qRetErr As String) As Boolean
        Try
            If File.Exists(qFil) Then
                File.Delete(qFil)
            End If
        Catch ex As Exception
            With Err()
                nRetErr = .Number
                qRetErr = .Description
            End With
            Exit Function
        End Try
        b_FilDel = True
    End Function


    Public Sub a_DelTmp(ByVal qFol As String)
        Try
            If Directory.Exists(qFol) Then
                Directory.Delete(qFol, True)
            End If
        Catch ex As Exception
            ' Nothing is reported; b_FolMak makes the folder again.
        End Try
    End Sub


    Public Sub a_Sleep(ByVal nSec As Single)
        ' Seconds become milliseconds, so 0.25 sleeps for 250 ms.
        Threading.Thread.Sleep(CInt(nSec * 1000))
    End Sub

End Module
