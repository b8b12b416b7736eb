Imports System.Reflection

''' <summary>
''' Jobs 1, 2, 3, 7 and 11: start-up, placeholder expansion, symbol search paths, the apps folder and
''' the retired Skat interface.
''' </summary>
Public Class StartupTests

    ''' <summary>
    ''' Start-up stores an apps path and a symbol folder, and later lookups expand the apps-path
    ''' placeholder and build symbol search paths. The search paths are cached in a private static
    ''' field, which this helper clears by reflection so that the next call rebuilds them after a
    ''' test changes folders. The apps path itself is read from the folder the assembly was loaded
    ''' from, tested on a copied assembly. The retired Skat interface must report itself unavailable
    ''' everywhere.
    ''' </summary>
    Private Shared Sub ForgetCachedSymbPaths()
        GetType(HMapVerkDBMain).GetField("pHMapSymbPathArr", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, Nothing)
    End Sub

    <Fact>
    Public Sub InititalizeValues_StoresExpandedAppsPath_TakesCarloFolderOnlyWhereItExists()
        Dim Symb As String = FormDriver.NewFolder("CARLO")
        Dim NoCarlo As String = FormDriver.NewFolder()

        ' Returns False for these arguments; only this call's result is checked.
        Assert.False(HMapVerkDBMain.InititalizeValues("C:\Apps\", Symb, 0.05))
        ' The new apps path is expanded with the earlier "C:\Apps\", giving "C:\Apps\HMap". Its
        ' symbol folder has no CARLO subfolder, so the earlier CARLO folder stays.
        HMapVerkDBMain.InititalizeValues("<TORTERIOAcadAppsPath>\HMap", NoCarlo, 0)
        ForgetCachedSymbPaths()

        Assert.Equal("C:\Apps\HMap", HMapVerkDBMain.HMapDirName("<TORTERIOAcadAppsPath>"))
        Assert.Equal(Symb & "\CARLO", HMapVerkDBMain.getHMapVerkehrSymbPaths()(0))
    End Sub

    <Fact>
    Public Sub HMapDirName_ExpandsThePlaceholderInAnyCase_WithOrWithoutTrailingBackslash()
        For Each AppsPath As String In {"C:\Apps\", "C:\Apps"}
            ' With or without a trailing backslash, expansion yields exactly one separator.
            HMapVerkDBMain.InititalizeValues(AppsPath, "", 0)
            Assert.Equal("C:\Apps\Symbole", HMapVerkDBMain.HMapDirName("<TORTERIOAcadAppsPath>\Symbole"))
            ' The placeholder is matched regardless of case.
            Assert.Equal("C:\Apps\Symbole", HMapVerkDBMain.HMapFileName("<torterioacadappspath>\Symbole"))
        Next
        ' A placeholder not at the start of the path is left as it is.
        Assert.Equal("D:\<TORTERIOAcadAppsPath>\Symbole", HMapVerkDBMain.HMapDirName("D:\<TORTERIOAcadAppsPath>\Symbole"))
    End Sub

    <Fact>
    Public Sub SymbPaths_AreCarloThenExistingUserFolder_BuiltOnceThenCached()
        ' The folder is created with CARLO and User subfolders.
        Dim Root As String = FormDriver.NewFolder("CARLO", "User")
        HMapVerkDBMain.InititalizeValues(Root, Root, 0)
        Dim Paths() As String
        Using New FormDriver()
            ' The setter runs inside a driver so any message it shows is collected.
            HMapVerkConfig.UserSpecVZ = "<TORTERIOAcadAppsPath>\User"
            ForgetCachedSymbPaths()
            Paths = HMapVerkDBMain.getHMapVerkehrSymbPaths()
            ' Changed after the paths were built, so the cached array below must ignore the
            ' change.
            HMapVerkConfig.UserSpecVZ = Root & "\Missing"
        End Using
        Assert.Equal({Root & "\CARLO", Root & "\User"}, Paths)
        Assert.Same(Paths, HMapVerkDBMain.getHMapVerkehrSymbPaths())

        ForgetCachedSymbPaths()
        ' Once rebuilt, the missing user folder is left out and only CARLO remains.
        Assert.Equal({Root & "\CARLO"}, HMapVerkDBMain.getHMapVerkehrSymbPaths())
    End Sub

    <Fact>
    Public Sub AppsPath_IsTheParentOfTheAssemblysFolder_WithTrailingBackslash()
        ' On Linux "C:\Apps\HMap" is one folder name; the code reads it as Windows folders.
        Dim Folder As String = FormDriver.NewFolder() & "/C:\Apps\HMap"
        IO.Directory.CreateDirectory(Folder)
        ' Copying the assembly into the folder means the copy's location ends in the HMap folder.
        IO.File.Copy(GetType(HMapVerkConfig).Assembly.Location, Folder & "\TORTERIOHMapHMapVerkDB.dll")

        Dim Copy As Assembly = Assembly.LoadFile(Folder & "\TORTERIOHMapHMapVerkDB.dll")
        ' The method is taken from the copy's own type, so it reads the copy's location.
        Dim AppsPath As MethodInfo = Copy.GetType(GetType(HMapVerkConfig).FullName).GetMethod("TORTERIOAcadAppsPath")

        ' Cutting "HMap" off the folder leaves the parent path with its trailing backslash.
        Assert.Equal(Left(Folder, Folder.Length - "HMap".Length), AppsPath.Invoke(Nothing, Nothing))
    End Sub

    <Fact>
    Public Sub SkatInterface_IsRetired_AndReportsItselfNotAvailable()
        ' Every entry point of the retired interface returns False.
        Assert.False(HMapVerkDBMain.DllIsEnabled())
        Assert.False(HMapVerkDBMain.DllIsRunning())
        Assert.False(HMapVerkDBMain.Login())
        Assert.False(HMapVerkDBMain.Logout())

        Dim Skat As New HMapSkatInt.BlNames("user", "pwd", "ODBC", 1, "", 0.025)
        Assert.False(Skat.DllLoginIsActive())
        ' Logout and myFinalize must run without throwing.
        Skat.Logout()
        Skat.myFinalize(False)
        Assert.False(HMapSkatInt.BlNames.DllIsEnabled(True))
    End Sub

End Class
