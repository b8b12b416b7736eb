' Keeps shared settings for symbol folders, a line segment distance and the current drawing scale,
' and expands paths that begin with the <TORTERIOAcadAppsPath> token. InititalizeValues saves the
' apps path in My.Settings first, so every later HMapDirName call expands the token against it.
' getHMapVerkehrSymbPaths builds the list of symbol folders once and caches it in a shared array.
' getLoginData shows a login dialog and reports whether it was confirmed.
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Public Class HMapVerkDBMain

    Private Shared pHMapSkatInt As HMapSkatInt = Nothing
    Private Shared pHMapSymbPath As String = ""
    Private Shared pHMapSymbPathArr() As String = Nothing
    Private Shared pLineSegDist As Double = 0.025
    Friend Shared CurrentDwgScale As Double = 1000.0 ' Aktueller (Eingabe-)Maßstab

    Public Shared Function InititalizeValues(TORTERIOAcadAppsPath As String, HMapSymbPath As String, LineSegDist As Double) As Boolean


        ' The argument goes through HMapDirName before it is stored, so a token in it expands
        ' against the previously saved value. This must run before the symbol path line below,
        ' which expands against the new value.
        My.Settings.TORTERIOAcadAppsPath = HMapDirName(TORTERIOAcadAppsPath)

        ' The symbol path is set only when a CARLO subfolder exists; otherwise it keeps its
        ' earlier value, which is empty at start.
        If My.Computer.FileSystem.DirectoryExists(HMapDirName(HMapSymbPath) & "\CARLO") Then pHMapSymbPath = HMapDirName(HMapSymbPath) & "\CARLO"

        ' Zero or negative distances are ignored, so the default 0.025 or an earlier value stays.
        If LineSegDist > 0 Then pLineSegDist = LineSegDist

        Return DllIsEnabled()

    End Function

    Public Shared Sub myFinalize(ShutDownAcadIsActive As Boolean)

        My.Settings.Save()

        On Error Resume Next

        On Error GoTo 0

    End Sub

    Public Shared Function DllIsEnabled() As Boolean
        Dim lRet As Boolean = False

        Try
            lRet = False
        Catch ex As Exception
            lRet = False
        End Try

        Return lRet
    End Function

    Public Shared Function DllIsRunning() As Boolean
        Return False
    End Function
    ''' <summary>
    ''' The result is True only when the dialog was not cancelled and DialogResultOK is set. The
    ''' dialog is disposed afterwards.
    ''' </summary>
    Public Shared Function getLoginData() As Boolean
        Dim lRet As Boolean = DllIsRunning()

        If DllIsRunning() = False Then
            Dim aLoginDlg As New F_VerkDbLogin
            With aLoginDlg
                .ShowDialog()
                If .DialogIsCancelled = False Then
                    If .DialogResultOK = True Then
                        lRet = True
                    End If
                End If
            End With
            If aLoginDlg IsNot Nothing Then
                If aLoginDlg.IsDisposed = False Then aLoginDlg.Dispose()
                aLoginDlg = Nothing
            End If
        End If

        Return lRet
    End Function

    Public Shared Function Login() As Boolean

        If pHMapSkatInt IsNot Nothing Then Logout()

        If pHMapSkatInt Is Nothing Then

        End If

        Return pHMapSkatInt IsNot Nothing
    End Function
    Public Shared Function Logout() As Boolean

        If pHMapSkatInt IsNot Nothing Then
            pHMapSkatInt = Nothing
        End If

    End Function

    ''' <summary>
    ''' A scale of zero or below is reported and replaced by 1000. The result is True only when
    ''' DllIsRunning returns True.
    ''' </summary>
    Private Shared Function setSkatIntVariables(DwgScale As Double) As Boolean
        Dim lRet As Boolean = False

        If DllIsRunning() Then
            If DwgScale > 0 Then
                CurrentDwgScale = DwgScale
            Else
                MessageAdd2("Ungültiger Maßstab übergeben (" & DwgScale.ToString & ")", Nothing, MsgTypes.All, False, Nothing)
                CurrentDwgScale = 1000.0
            End If
            lRet = True
        End If

        Return lRet

    End Function

    ''' <summary>
    ''' The token is 22 characters long and Mid is 1-based, so Length+1 starts just after the token.
    ''' When the saved path ends in "\", one more character is skipped. Example: with "C:\Apps\",
    ''' "&lt;TORTERIOAcadAppsPath&gt;\Symb" becomes "C:\Apps\Symb".
    ''' </summary>
    Public Shared Function HMapDirName(DirName As String) As String

        If DirName.ToUpper.StartsWith("<TORTERIOACADAPPSPATH>") Then
            If My.Settings.TORTERIOAcadAppsPath.EndsWith("\") Then
                Return My.Settings.TORTERIOAcadAppsPath & Mid(DirName, "<TORTERIOAcadAppsPath>".Length + 2)
            Else
                Return My.Settings.TORTERIOAcadAppsPath & Mid(DirName, "<TORTERIOAcadAppsPath>".Length + 1)
            End If
        Else
            Return DirName
        End If

    End Function


    Public Shared Function HMapFileName(FileName As String) As String
        Return HMapDirName(FileName)
    End Function

    ''' <summary>
    ''' The first call adds pHMapSymbPath, if set, and then the user folder from settings, if it
    ''' exists. For an empty array GetUpperBound gives -1, so each ReDim grows the array by one
    ''' slot.
    ''' </summary>
    Public Shared Function getHMapVerkehrSymbPaths() As String()
        Dim aPathArr() As String = New String() {}

        If pHMapSymbPathArr Is Nothing Then

            If pHMapSymbPath IsNot Nothing AndAlso pHMapSymbPath.Length > 0 Then
                ReDim Preserve aPathArr(aPathArr.GetUpperBound(0) + 1)
                aPathArr(aPathArr.GetUpperBound(0)) = pHMapSymbPath
            End If

            Dim aStandardVerkehrPath As String = HMapDirName(My.Settings.HMapVerkDB_UserSpecVZ)
            If aStandardVerkehrPath IsNot Nothing AndAlso aStandardVerkehrPath.Length > 0 Then
                If My.Computer.FileSystem.DirectoryExists(aStandardVerkehrPath) Then
                    ReDim Preserve aPathArr(aPathArr.GetUpperBound(0) + 1)
                    aPathArr(aPathArr.GetUpperBound(0)) = aStandardVerkehrPath
                End If
            End If
            ' aPathArr is never Nothing here, so even an empty result is cached, and later calls
            ' return it unchanged.
            If aPathArr IsNot Nothing Then pHMapSymbPathArr = aPathArr
        Else
            aPathArr = pHMapSymbPathArr
        End If

        Return aPathArr
    End Function

End Class
