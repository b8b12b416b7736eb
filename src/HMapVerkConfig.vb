' Shared settings for the drawing tool, mostly exposed as properties whose DisplayName,
' Description and Category attributes suit a property-grid editor. Each browsable property reads
' and writes My.Settings directly. The scale setters refuse values at or below zero with a
' message, and the directory setter stores its value before warning. Nothing here calls
' My.Settings.Save, so changes persist only once some caller saves, as the login dialog's OK
' button does. Alongside sit a cached path derived from the running assembly, a lazily created
' shared Collection with an explicit teardown, and two in-memory query flags hidden from the
' editor.
Imports System.ComponentModel

Public Class HMapVerkConfig
''' <summary>
''' Name der Konfigurationsdatei, in welcher der Zusammenhang zwischen
''' VZ-Symbolen (Namen der Zeichnungsbasisblöcke) und Datenbank-Feldern beschrieben ist  
''' </summary>
''' <value></value>
''' <returns></returns>
''' <remarks></remarks>
<DisplayName("DBInterface Konfigurationsdatei"), _
Description("HMap-Konfigurationsdatei für die Übersetzung von CAD-Symbolen zu Datenbank"), _
Category("allgemein")>  _
Public Shared Property ConfigFileName() As String
    Get
        ConfigFileName = My.Settings.HMapVerkDB_ConfigFileName
    End Get
    Set(ByVal value As String)
        My.Settings.HMapVerkDB_ConfigFileName = value
    End Set
End Property
<DisplayName("Verzeichnis userbezogene VZ"), _
Description("Verzeichnis, in welchem userspezifische VZ gespeichert/abgerufen werden"), _
Category("Symbole")>  _
Public Shared Property UserSpecVZ() As String
    Get
        UserSpecVZ = My.Settings.HMapVerkDB_UserSpecVZ
    End Get
    Set(ByVal value As String)
        My.Settings.HMapVerkDB_UserSpecVZ = value
        ' The value is already stored, so a directory that does not exist is kept; the check only
        ' warns.
        If My.Computer.FileSystem.DirectoryExists(value) = False Then
            MsgBox("angegebenes Verzeichnis existiert nicht")
        End If

    End Set
End Property
''' <summary>
''' DefaultValue only tells a property editor which value counts as default; the getter still
''' returns whatever My.Settings holds.
''' </summary>
<DisplayName("Skalierung Befestigung"), _
DefaultValue(1.0), _
Description("Skalierung Befestigungssymbol"), _
 Category("Symbole")>  _
Public Shared Property ScaleBef() As Double
    Get
        ScaleBef = My.Settings.HMapVerk_ScaleBef
    End Get
    Set(ByVal value As Double)
        ' Zero or a negative value shows the message and leaves the stored scale unchanged, e.g.
        ' setting -2.0 keeps the previous scale.
        If value > 0.0 Then
            My.Settings.HMapVerk_ScaleBef = value
        Else
            MsgBox("der angegebene Wert muß > 0.0 sein")
        End If
    End Set
End Property
<DisplayName("Skalierung Betrachtung"), _
DefaultValue(1.0), _
Description("Skalierung Betrachtungssymbol"), _
Category("Symbole")>  _
Public Shared Property ScaleBetr() As Double
    Get
        ScaleBetr = My.Settings.HMapVerk_ScaleBetr
    End Get
    Set(ByVal value As Double)
        If value > 0.0 Then
            My.Settings.HMapVerk_ScaleBetr = value
        Else
            MsgBox("der angegebene Wert muß > 0.0 sein")
        End If
    End Set
End Property
<DisplayName("Skalierung Verkehrszeichen"), _
DefaultValue(1.0), _
Description("Skalierung Verkehrszeichen-Symbol"), _
Category("Symbole")>  _
Public Shared Property ScaleVZ() As Double
    Get
        ScaleVZ = My.Settings.HMapVerk_ScaleVZ
    End Get
    Set(ByVal value As Double)
        If value > 0.0 Then
            My.Settings.HMapVerk_ScaleVZ = value
        Else
            MsgBox("der angegebene Wert muß > 0.0 sein")
        End If
    End Set
 End Property
 <DisplayName("Verschiebung VZ an Betrachtung"), _
 DefaultValue(0.0), _
 Description("Abstandsaddition/reduktion auf Betrachtung (in AutoCAD-Einheiten), ein negativer Wert bedeutet, die VZ wandern näher zum Betrachtungseinfügepunkt, ein positiver Wert: die VZ beginnen entfernter von Betrachtungseinfügepunkt"), _
Category("Verschiebung auf Betrachtung")>  _
Public Shared Property VZDistAddOnBetrY() As Double
    Get
        VZDistAddOnBetrY = My.Settings.HMapVerk_VZDistAddOnBetrY
    End Get
    Set(ByVal value As Double)
        ' No range check here, because the description allows negative values, which move the
        ' symbols toward the insertion point.
        My.Settings.HMapVerk_VZDistAddOnBetrY = value
    End Set
End Property
 <DisplayName("Verschiebung-Skalierung VZ quer zu Betrachtung"), _
    DefaultValue(1.0), _
    Description("Abstandsmultiplikation der Verkehrszeichenblöcke quer zur Betrachtungsrichtung"), _
   Category("Verschiebung auf Betrachtung")>  _
Public Shared Property VZDistScaleOnBetrX() As Double
    Get
        VZDistScaleOnBetrX = My.Settings.HMapVerk_VZDistScaleOnBetrX
    End Get
    Set(ByVal value As Double)
        If value > 0.0 Then
            My.Settings.HMapVerk_VZDistScaleOnBetrX = value
        Else
            MsgBox("der angegebene Wert muß > 0.0 sein")
        End If
    End Set
End Property
<DisplayName("Verschiebung-Skalierung VZ entlang Betrachtung"), _
DefaultValue(1.0), _
Description("Abstandsmultiplikation der Verkehrszeichenblöcke entlang der Betrachtung"), _
Category("Verschiebung auf Betrachtung")>  _
Public Shared Property VZDistScaleOnBetrY() As Double
    Get
        VZDistScaleOnBetrY = My.Settings.HMapVerk_VZDistScaleOnBetrY
    End Get
    Set(ByVal value As Double)
        If value > 0.0 Then
            My.Settings.HMapVerk_VZDistScaleOnBetrY = value
        Else
            MsgBox("der angegebene Wert muß > 0.0 sein")
        End If
    End Set
End Property
<DisplayName("Ausgabe Meldungen"), _
DefaultValue(True), _
Description("Meldungen bei Abfrage/Speichern aus/in Vz-Datenbank werden für jedes Detail in der AutoCAD-Befehlszeile erzeugt"), _
 Category("allgemein")>  _
Public Shared Property OutputMessages() As Boolean
    Get
        OutputMessages = My.Settings.HMapVerkDB_OutputMessages
    End Get
    Set(ByVal value As Boolean)
        My.Settings.HMapVerkDB_OutputMessages = value
    End Set
End Property
''' <summary>
''' An empty string marks the path as not yet computed.
''' </summary>
Private Shared pTORTERIOAcadAppsPath As String = ""
Public Shared Function TORTERIOAcadAppsPath() As String
    ' Computed once and cached for the rest of the process.
    If pTORTERIOAcadAppsPath.Length = 0 Then
        Dim aAssemblyFile As String
        Dim aAssemblyDir As String
        Dim aParentDir As String
        aAssemblyFile = System.Reflection.Assembly.GetExecutingAssembly.Location
        ' Strips the file name, then one directory level, e.g. "C:\a\b\app.dll" gives "C:\a\b",
        ' then "C:\a", and the function returns "C:\a\".
        aAssemblyDir = Left(aAssemblyFile, aAssemblyFile.LastIndexOf("\"))
        aParentDir = Left(aAssemblyDir, aAssemblyDir.LastIndexOf("\"))
        pTORTERIOAcadAppsPath = aParentDir + "\"
    End If

    Return pTORTERIOAcadAppsPath

End Function

Private Shared pVerkBlockColl As Collection = Nothing

''' <summary>
''' Creates the collection on first use and returns the same instance on each later call until
''' VerkBlockCollFinalize runs.
''' </summary>
Public Shared Function VerkBlockColl() As Collection
    If pVerkBlockColl Is Nothing Then
        pVerkBlockColl = New Collection
    End If

    Return pVerkBlockColl
End Function
Public Shared Sub VerkBlockCollFinalize()
    If pVerkBlockColl IsNot Nothing Then
        ' Clearing before dropping the reference empties the instance for any caller still holding
        ' it. The next VerkBlockColl call starts a fresh, empty collection.
        pVerkBlockColl.Clear()
        pVerkBlockColl = Nothing

    End If
End Sub
''' <summary>
''' Kept only in memory and not in My.Settings, so it is False again at each process start;
''' Browsable(False) hides it from the editor.
''' </summary>
Private Shared pQueryByDate As Boolean = False
<Browsable(False)> _
Public Shared Property QueryByDate() As Boolean
    Get
        QueryByDate = pQueryByDate
    End Get
    Set(ByVal value As Boolean)
        pQueryByDate = value
    End Set
End Property
''' <summary>
''' Like QueryByDate, this is held only for the current process and is never persisted.
''' </summary>
Private Shared pQueryDateStr As String = ""
<Browsable(False)> _
Public Shared Property QueryDateStr() As String
    Get
        QueryDateStr = pQueryDateStr
    End Get
    Set(ByVal value As String)
        pQueryDateStr = value
    End Set
End Property
Public Shared Function IsInstalled() As Boolean

    ' Always returns True.
    IsInstalled = True

End Function

End Class
