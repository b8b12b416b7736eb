Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Lets a call that opens forms run without a person: a Windows Forms timer, started before the
''' call, closes each message box that opens and keeps its text, and hands every other form that
''' opens to OnForm once.
''' </summary>
Friend Class FormDriver
    Implements IDisposable

    Private WithEvents Ticker As New Timer With {.Interval = 50}
    Private ReadOnly Seen As New List(Of Form)
    Private ReadOnly OnForm As Action(Of Form)
    Friend ReadOnly Messages As New List(Of String)

    Friend Sub New(Optional ByVal OnForm As Action(Of Form) = Nothing)
        Me.OnForm = OnForm
        Ticker.Start()
    End Sub

    Private Sub Ticker_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Ticker.Tick
        For Each OpenForm As Form In Application.OpenForms.Cast(Of Form).ToList
            If Not Seen.Contains(OpenForm) Then
                Seen.Add(OpenForm)
                If OpenForm.GetType.Name = "MessageBoxForm" Then
                    Messages.Add(CStr(OpenForm.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(OpenForm)))
                    OpenForm.BeginInvoke(New MethodInvoker(AddressOf OpenForm.Close))
                ElseIf OnForm IsNot Nothing Then
                    OpenForm.BeginInvoke(New MethodInvoker(Sub() OnForm(OpenForm)))
                End If
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Ticker.Dispose()
    End Sub

    ''' <summary>
    ''' The library's own My.Settings, to reload them from the settings file.
    ''' </summary>
    Friend Shared Function LibrarySettings() As Configuration.ApplicationSettingsBase
        Return CType(GetType(HMapVerkConfig).Assembly.GetType("TORTERIO.HMap.HMapVerkDB.My.MySettings").GetProperty("Default").GetValue(Nothing), Configuration.ApplicationSettingsBase)
    End Function

    Friend Shared Function NewFolder(ParamArray SubFolders() As String) As String
        Dim Root As String = IO.Path.Combine(IO.Path.GetTempPath, IO.Path.GetRandomFileName)
        IO.Directory.CreateDirectory(Root)
        For Each SubFolder As String In SubFolders
            IO.Directory.CreateDirectory(IO.Path.Combine(Root, SubFolder))
        Next
        Return Root
    End Function
End Class
