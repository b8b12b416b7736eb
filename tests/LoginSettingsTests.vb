''' <summary>
''' Jobs 4, 5, 6 and 8: the login dialog, the settings page, saving at shut-down and the shared state.
''' </summary>
Public Class LoginSettingsTests

    ''' <summary>
    ''' The login dialog is driven through FormDriver, which runs a callback on the shown form and
    ''' collects any messages it shows. Tests check what getLoginData returns, what is kept in the
    ''' library settings, that configuration setters refuse bad values with a message, that
    ''' myFinalize saves settings, and that the block collection is rebuilt after finalizing. The
    ''' configuration is shared state, so each test sets the values it checks. The field order here
    ''' (user, password, ODBC name, log level) is the index order of every Values array.
    ''' </summary>
    Private Shared FieldNames() As String = {"TXT_HMapVerkDB_UserName", "TXT_HMapVerkDB_UserPwd", "TXT_ODBCDbName", "TXT_DbLogLevel"}

    ''' <summary>
    ''' Shows the dialog, keeps what its fields show, types Values into them and presses Button.
    ''' </summary>
    Private Shared Function Login(ByVal Button As String, ByVal Values() As String, ByRef Shown() As String, ByRef Messages As List(Of String)) As Boolean
        ' Upper bound 3, so four slots, one per field name.
        Dim Before(3) As String
        Using Driver As New FormDriver(Sub(Dialog As Form)
                                           For i As Integer = 0 To 3
                                               ' The prefilled text is read before it is
                                               ' overwritten, so a test sees what the dialog
                                               ' showed.
                                               Before(i) = Dialog.Controls(FieldNames(i)).Text
                                               Dialog.Controls(FieldNames(i)).Text = Values(i)
                                           Next
                                           CType(Dialog.Controls(Button), Button).PerformClick()
                                       End Sub)
            ' The dialog is shown inside getLoginData, and the driver's callback fills it in and
            ' presses the button.
            Login = HMapVerkDBMain.getLoginData()
            ' Messages are taken while the driver is still alive.
            Messages = Driver.Messages
        End Using
        Shown = Before
    End Function

    <Fact>
    Public Sub LoginDialog_OkWithGoodData_SavesAndReturnsTrue_NextDialogShowsIt()
        Dim Shown() As String = Nothing, Messages As List(Of String) = Nothing
        ' Ticks make the user name unique, so the value found after Reload cannot be left over
        ' from an earlier run.
        Dim Values() As String = {"anna" & Now.Ticks, "geheim", "MetaDB", "3"}

        Assert.True(Login("CMD_OK", Values, Shown, Messages))
        Assert.Empty(Messages)

        ' A cancelled second dialog is used only to read the fields the first login left behind.
        Assert.False(Login("CMD_Cancel", {"", "", "", ""}, Shown, Messages))
        Assert.Equal(Values, Shown)
        ' Reload rereads the stored settings, proving the value was saved and not only held in
        ' memory.
        FormDriver.LibrarySettings().Reload()
        Assert.Equal(Values(0), FormDriver.LibrarySettings()("HMapVerkDB_UserName"))
    End Sub

    <Fact>
    Public Sub LoginDialog_MissingLogLevelOrCancel_ReturnFalse()
        Dim Shown() As String = Nothing, Messages As List(Of String) = Nothing

        Assert.False(Login("CMD_OK", {"anna", "geheim", "MetaDB", ""}, Shown, Messages))
        Assert.Equal({"Kein Logging-Level angegeben, Abbruch"}, Messages)

        Assert.False(Login("CMD_Cancel", {"anna", "geheim", "MetaDB", "3"}, Shown, Messages))
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub Settings_RejectedScale_KeepsOldValueAndShowsMessage()
        For Each Name As String In {"ScaleBef", "ScaleBetr", "ScaleVZ", "VZDistScaleOnBetrX", "VZDistScaleOnBetrY"}
            Dim Scale As Reflection.PropertyInfo = GetType(HMapVerkConfig).GetProperty(Name)
            ' The valid value is set outside the driver, so it adds no message.
            Scale.SetValue(Nothing, 2.5)
            Using Driver As New FormDriver()
                ' Zero is rejected; the message list must hold exactly this one entry.
                Scale.SetValue(Nothing, 0.0)
                Assert.Equal({"der angegebene Wert muß > 0.0 sein"}, Driver.Messages)
            End Using
            ' The rejected set leaves the previous 2.5 in place.
            Assert.Equal(2.5, Scale.GetValue(Nothing))
        Next
    End Sub

    <Fact>
    Public Sub Settings_UserSpecVZ_KeepsAMissingFolderButWarns()
        Dim Root As String = FormDriver.NewFolder()
        Using Driver As New FormDriver()
            ' An existing folder is accepted without a message.
            HMapVerkConfig.UserSpecVZ = Root
            HMapVerkConfig.UserSpecVZ = Root & "/Missing"
            Assert.Equal({"angegebenes Verzeichnis existiert nicht"}, Driver.Messages)
        End Using
        ' The missing path is still stored despite the warning.
        Assert.Equal(Root & "/Missing", HMapVerkConfig.UserSpecVZ)
    End Sub

    <Fact>
    Public Sub MyFinalize_SavesTheSettings_ReloadReadsThemBack()
        Dim Stamp As String = Now.Ticks.ToString
        ' A unique file name shows that the saved value, not a default, comes back.
        HMapVerkConfig.ConfigFileName = "HMapVerk" & Stamp & ".cfg"
        HMapVerkConfig.ScaleVZ = 1.5
        HMapVerkConfig.VZDistAddOnBetrY = -0.5
        HMapVerkConfig.OutputMessages = False
        ' Saves the settings set above.
        HMapVerkDBMain.myFinalize(False)

        ' These unsaved values must be replaced by Reload, showing that the properties read the
        ' stored settings.
        HMapVerkConfig.ConfigFileName = "unsaved.cfg"
        HMapVerkConfig.ScaleVZ = 9
        HMapVerkConfig.VZDistAddOnBetrY = 9
        HMapVerkConfig.OutputMessages = True
        FormDriver.LibrarySettings().Reload()

        Assert.Equal("HMapVerk" & Stamp & ".cfg", HMapVerkConfig.ConfigFileName)
        Assert.Equal(1.5, HMapVerkConfig.ScaleVZ)
        Assert.Equal(-0.5, HMapVerkConfig.VZDistAddOnBetrY)
        Assert.False(HMapVerkConfig.OutputMessages)
    End Sub

    <Fact>
    Public Sub SharedState_BlockCollectionStartsAnewAfterFinalize()
        Dim Coll As Collection = HMapVerkConfig.VerkBlockColl()
        Coll.Add("VZ")
        Assert.Same(Coll, HMapVerkConfig.VerkBlockColl())

        ' Finalizing empties the old instance, and the next call creates a new, empty one.
        HMapVerkConfig.VerkBlockCollFinalize()
        Assert.Equal(0, Coll.Count)
        Assert.NotSame(Coll, HMapVerkConfig.VerkBlockColl())
        Assert.Equal(0, HMapVerkConfig.VerkBlockColl().Count)
    End Sub

End Class
