' Caches configuration rows that describe symbol states and block-symbol definitions, and places
' helper block references (background frames, group frames and zone-end markers) around
' traffic-sign block references in an AutoCAD drawing. SkatStates and BlNames keep shared
' Collections keyed by ID string, filled one row at a time through addStateItem and addSymbItem.
' Building each BlInsDefItem also appends its block-name filter to the shared comma-separated
' lists in BlSearchNames. The lookups getLayerName, getBlockName and findSymbItem read these
' caches, so the rows must be loaded first, and the clear methods reset them. The drawing routines
' undo a reference's block transform, measure extents in block space, insert or resize the frame,
' and then reapply the transform in a Finally block.
Imports TORTERIO.TORTERIOTools
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports System.Runtime.InteropServices
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcConn
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.TORTERIOTools.TORTERIOString
Imports Autodesk.AutoCAD.ApplicationServices


Public Class HMapSkatInt
    Private Const DllPath As String = "<TORTERIOAcadAppsPath>\HMapSkatIntNET\skatcad.dll"
    ''' <summary>
    ''' Margin for the group frame in drawGroupBlRef2, scaled by CurrentDwgScale/1000 (scale 500
    ''' gives 0.1*500/1000 = 0.05 drawing units). drawExtentsBlRef also multiplies it by the text
    ''' height to raise the background insert point.
    ''' </summary>
    Const VzGroupSizeAdd As Double = 0.1
    ''' <summary>
    ''' Margin for the background frame in drawExtentsBlRef, scaled by CurrentDwgScale/1000, so a
    ''' scale of 1000 adds 0.05 to both width and height before the 1.01 factor.
    ''' </summary>
    Const VzBackGroundSizeAdd As Double = 0.05

    ''' <summary>
    ''' Set to True only by myFinalize and never reset here. Once set, DllIsEnabled no longer runs
    ''' its 32-bit check, and MdbIsEnabled changes when it posts its message.
    ''' </summary>
    Private Shared pShutDownAcadIsActive As Boolean = False
    ''' <summary>
    ''' Becomes True once running32BIT(False) has returned True, so that check runs at most once
    ''' successfully. A False result leaves this flag unset, so the check is repeated on the next
    ''' call.
    ''' </summary>
    Private Shared pDllIsChecked As Boolean = False
    ''' <summary>
    ''' Starts False. DllIsEnabled returns True only when this flag and MdbIsEnabled are both True.
    ''' </summary>
    Private Shared pDllIsEnabled As Boolean = False

    'Schnittstelle 
    Friend Shared pSkatCommon As Object = Nothing

    'Schnittstelle noch nutzbar?
    Private Shared pMdbConfTable As DataTable = Nothing
    ''' <summary>
    ''' Together with pMdbConfTable, this must be non-Nothing for MdbIsEnabled to return True and
    ''' for the constructor's ready check to pass. Logout disposes both tables and sets them to
    ''' Nothing for every instance, because they are Shared.
    ''' </summary>
    Private Shared pMdbSkatStateTable As DataTable = Nothing


    'Object Deklrations and functions for the state-frequency functions in AIR-IS
    Public Class SkatStates
        ''' <summary>
        ''' Keyed by the decimal string of StatID and created lazily by addStateItem. getLayerName
        ''' and getBlockName call States.Contains without a Nothing check, so at least one item must
        ''' have been added since the last clear.
        ''' </summary>
        Friend Shared States As Collection = Nothing

        ''' <summary>
        ''' Sets the field back to Nothing after emptying it, so the next addStateItem builds a
        ''' fresh Collection.
        ''' </summary>
        Friend Shared Sub clear()
            If States IsNot Nothing Then
                States.Clear()
                States = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Returns False only for a Nothing row or when building the item throws. A row with a
        ''' negative STAT_ID is skipped and a repeated STAT_ID keeps the first item, and both cases
        ''' still return True. For example, two rows with STAT_ID 2 leave only the first one cached.
        ''' </summary>
        Friend Shared Function addStateItem(ByRef ConfigDbRow As DataRow) As Boolean
            Dim RVal As Boolean = True

            Try
                If ConfigDbRow IsNot Nothing Then
                    Dim NewItem As New StateItem(ConfigDbRow)
                    If NewItem IsNot Nothing AndAlso NewItem.StatID >= 0 Then
                        If States Is Nothing Then States = New Collection
                        ' The key must match SkatSymbStatus.ToString in the lookup methods.
                        ' Contains is checked first because Collection.Add throws on a duplicate
                        ' key.
                        If Not States.Contains(NewItem.StatID.ToString) Then States.Add(NewItem, NewItem.StatID.ToString)
                    End If
                Else
                    RVal = False
                End If
            Catch ex As Exception
                ' Conversion failures in the StateItem constructor arrive here, such as a missing
                ' column or a DBNull in STAT_ID or STAT_Order.
                MessageAdd2("Fehler beim Hinzufügen eines Datensatzes aus der ConfigDB (T_SymbStatus) zum internen Cache", ex, MsgTypes.Err)
                RVal = False
            End Try

            Return RVal
        End Function

        ''' <summary>
        ''' Appends the state's layer suffix to the given name. For a state whose suffix is "_P",
        ''' "VZ" with that status becomes "VZ_P". An empty suffix returns the name unchanged. An
        ''' unknown status posts an error and also returns the original name.
        ''' </summary>
        Friend Shared Function getLayerName(ByVal OrigLayerName As String, ByVal SkatSymbStatus As Integer) As String
            getLayerName = OrigLayerName
            If States.Contains(SkatSymbStatus.ToString) Then
                Dim TmpObj As StateItem = CType(States.Item(SkatSymbStatus.ToString), StateItem)
                If TmpObj.LayerNameSuffix IsNot Nothing AndAlso TmpObj.LayerNameSuffix.Length > 0 Then getLayerName = getLayerName & TmpObj.LayerNameSuffix
            Else
                MessageAdd2("Unbekannter Skat-SymbolStatus (" & SkatSymbStatus.ToString & ")", Nothing, MsgTypes.Err)
            End If
        End Function

        ''' <summary>
        ''' Works like getLayerName but uses BlockNameSuffix. drawGroupBlRef2 uses it to choose a
        ''' state-specific group block name from the sign's status.
        ''' </summary>
        Friend Shared Function getBlockName(ByVal OrigBlockName As String, ByVal SkatSymbStatus As Integer) As String
            getBlockName = OrigBlockName
            If States.Contains(SkatSymbStatus.ToString) Then
                Dim TmpObj As StateItem = CType(States.Item(SkatSymbStatus.ToString), StateItem)
                If TmpObj.BlockNameSuffix IsNot Nothing AndAlso TmpObj.BlockNameSuffix.Length > 0 Then getBlockName = getBlockName & TmpObj.BlockNameSuffix
            Else
                MessageAdd2("Unbekannter Skat-SymbolStatus (" & SkatSymbStatus.ToString & ")", Nothing, MsgTypes.Err)
            End If
        End Function

        ''' <summary>
        ''' Holds one row of the state configuration table, keyed in States by StatID.
        ''' </summary>
        Public Class StateItem
            Friend StatID As Integer = 0
            Friend DescShort As String = ""
            Friend DescLong As String = ""
            Friend LayerNameSuffix As String = ""
            Friend BlockNameSuffix As String = ""
            Friend IsEditable As Boolean = True
            Friend Order As Integer = 0

            ''' <summary>
            ''' STAT_ID and STAT_Order go through implicit numeric conversion, so DBNull in those
            ''' columns throws. The text columns use ToString, so DBNull becomes an empty string and
            ''' therefore an empty suffix.
            ''' </summary>
            Friend Sub New(ByVal ConfigDbRow As DataRow)
                StatID = ConfigDbRow("STAT_ID")
                DescShort = ConfigDbRow("STAT_BezShort").ToString
                DescLong = ConfigDbRow("STAT_BezLong").ToString
                LayerNameSuffix = ConfigDbRow("STAT_EntLayerSuffix").ToString
                BlockNameSuffix = ConfigDbRow("STAT_EntBlNameSuffix").ToString
                ' Any positive value makes the state editable, while 0 or a negative value does
                ' not.
                IsEditable = CInt(ConfigDbRow("STAT_IsEditable")) > 0
                Order = ConfigDbRow("STAT_Order")
            End Sub
        End Class
    End Class

    ''' <summary>
    ''' Holds the symbol-definition cache and the drawing helpers. Its instance part manages the COM
    ''' objects that Logout releases.
    ''' </summary>
    Public Class BlNames

        Private pUserDefinedVzPath As String = ""
        ''' <summary>
        ''' These fields are late-bound Object fields. Logout releases each one through Marshal and
        ''' resets it to Nothing.
        ''' </summary>
        Private pAllVschAttrib = Nothing
        Private pVkzMaterial = Nothing
        Private pVkzBfstTyp = Nothing
        Private pVkzVschFormat = Nothing
        Private pVkzVschAusfuehrung = Nothing
        Private pVkzVschFolienTyp = Nothing
        Private pVkzVSchCodeNames = Nothing
        '!!PlaningStatus ist eine eigenständige Tabelle, um flexibel zu sein, Umstellung auf anderes Feld innerhalb der Vsk sollte flexible funktionieren
        Private pVkzPlaningStatus = Nothing
        Private pBmrkCodes = Nothing

        'Garantieren, dass die Mapobjekte installiert sind
        Private Const pCheckMapObjectsInstalled As Boolean = True
        Private pMapObjectsInstalled As Boolean = False

        'Liste mit allen erlaubten SpeicherObjekten
        Friend Shared BlInsNames As Collection = Nothing

        'ID über die die Groupblock-Definitationen abgerufen werden können
        Friend Shared GroupDefID As Integer = 9999998
        ''' <summary>
        ''' Each helper-name array holds a base block name followed by its _SW variant, the same
        ''' suffix pair that BlInsDefItem adds to the search lists.
        ''' </summary>
        Friend Shared GroupDefBlNames() As String = {"VT_VZ_VZ00_GROUP", "VT_VZ_VZ00_GROUP_SW"}
        Friend Shared GroupDefHelperBlNames() As String = {"VT_VZ_VZ00_GROUP_ZONEEND", "VT_VZ_VZ00_GROUP_ZONEEND_SW"}
        Friend Shared OtherDefHelperBlNames() As String = {"VT_VZ_VZ00_BACKGROUND", "VT_VZ_VZ00_BACKGROUND_SW"}

        ''' <summary>
        ''' Does nothing unless DllIsEnabled(True) holds. Otherwise it posts an error and calls
        ''' Logout. LoginOk is only ever False here, so the ready check below also ends in Logout,
        ''' and afterwards DllLoginIsActive returns False and the shared tables are Nothing.
        ''' </summary>
        Public Sub New(ByVal LoginName As String,
                   ByVal LoginPwd As String,
                   ByVal ODBCName As String,
                   ByVal ErrLevel As Integer,
                   ByVal UserDefinedVzPath As String,
                   ByVal LineSegDist As Double)

            If BlNames.DllIsEnabled(True) Then

                Dim LoginOk As Boolean = False
                Try
                    MessageAdd("Verbindungsaufbau mit 'skatcad.dll' nicht unterstützt", "TORTERIO.HMap.HMapVerkDB.HMapSkatInt.New", Nothing, MsgTypes.Err)
                    Me.Logout()
                Catch ex As Exception
                    MessageAdd("Fehler beim Initialisieren von 'skatcad.dll'", "TORTERIO.HMap.HMapVerkDB.HMapSkatInt.New", ex, MsgTypes.Err)
                    Me.Logout()
                End Try

                'fertig/ok?
                If pSkatCommon IsNot Nothing AndAlso LoginOk AndAlso pMdbConfTable IsNot Nothing AndAlso pMdbSkatStateTable IsNot Nothing Then
                    'fertig initialisiert
                Else
                    Me.Logout()
                End If
            End If
        End Sub

        ''' <summary>
        ''' The flag must be set before Logout runs, so later DllIsEnabled calls skip the
        ''' running32BIT check for the rest of the session.
        ''' </summary>
        Public Sub myFinalize(ByVal ShutDownAcadIsActive As Boolean)
            'loggt automatisch im Destruktor aus, aber nur sauber wenn Acad noch aktiv ist
            If ShutDownAcadIsActive Then pShutDownAcadIsActive = True
            Me.Logout()
        End Sub

        ''' <summary>
        ''' Releases every COM field and disposes the shared tables. pSkatCommon and the tables are
        ''' Shared, so calling Logout on any instance clears them for all instances and for the
        ''' static lookups.
        ''' </summary>
        Public Sub Logout()




            ' Lets a failing release skip to the next statement instead of stopping the method, so
            ' each remaining object still gets released.
            On Error Resume Next

            If pAllVschAttrib IsNot Nothing Then
                ' ReleaseComObject drops one reference, and FinalReleaseComObject then drops the
                ' count to zero, so the wrapper is detached even if it was handed out more than
                ' once.
                Marshal.ReleaseComObject(pAllVschAttrib)
                Marshal.FinalReleaseComObject(pAllVschAttrib)
                pAllVschAttrib = Nothing
            End If
            If pVkzMaterial IsNot Nothing Then
                Marshal.ReleaseComObject(pVkzMaterial)
                Marshal.FinalReleaseComObject(pVkzMaterial)
                pVkzMaterial = Nothing
            End If
            If pVkzBfstTyp IsNot Nothing Then
                Marshal.ReleaseComObject(pVkzBfstTyp)
                Marshal.FinalReleaseComObject(pVkzBfstTyp)
                pVkzBfstTyp = Nothing
            End If
            If pVkzVschFormat IsNot Nothing Then
                Marshal.ReleaseComObject(pVkzVschFormat)
                Marshal.FinalReleaseComObject(pVkzVschFormat)
                pVkzVschFormat = Nothing
            End If
            If pVkzVschAusfuehrung IsNot Nothing Then
                Marshal.ReleaseComObject(pVkzVschAusfuehrung)
                Marshal.FinalReleaseComObject(pVkzVschAusfuehrung)
                pVkzVschAusfuehrung = Nothing
            End If
            If pVkzVschFolienTyp IsNot Nothing Then
                Marshal.ReleaseComObject(pVkzVschFolienTyp)
                Marshal.FinalReleaseComObject(pVkzVschFolienTyp)
                pVkzVschFolienTyp = Nothing
            End If
            If pVkzVSchCodeNames IsNot Nothing Then
                Marshal.ReleaseComObject(pVkzVSchCodeNames)
                Marshal.FinalReleaseComObject(pVkzVSchCodeNames)
                pVkzVSchCodeNames = Nothing
            End If
            If pVkzPlaningStatus IsNot Nothing Then
                Marshal.ReleaseComObject(pVkzPlaningStatus)
                Marshal.FinalReleaseComObject(pVkzPlaningStatus)
                pVkzPlaningStatus = Nothing
            End If

            If pBmrkCodes IsNot Nothing Then
                Marshal.ReleaseComObject(pBmrkCodes)
                Marshal.FinalReleaseComObject(pBmrkCodes)
                pBmrkCodes = Nothing
            End If
            ' The shared interface object is released after all the objects obtained from it.
            If pSkatCommon IsNot Nothing Then
                Marshal.ReleaseComObject(pSkatCommon)
                Marshal.FinalReleaseComObject(pSkatCommon)
                pSkatCommon = Nothing
            End If

            If pMdbConfTable IsNot Nothing Then
                pMdbConfTable.Dispose()
                pMdbConfTable = Nothing
            End If
            If pMdbSkatStateTable IsNot Nothing Then
                pMdbSkatStateTable.Dispose()
                pMdbSkatStateTable = Nothing
            End If

            ' GetTotalMemory(True) forces a full collection, and WaitForPendingFinalizers then
            ' blocks until the finalizers of the released wrappers have run.
            GC.GetTotalMemory(True)
            GC.WaitForPendingFinalizers()
            On Error GoTo 0
        End Sub

#Region "Properties"

        ''' <summary>
        ''' Reflects only whether the shared interface object is set. The constructor path and
        ''' Logout both leave it Nothing.
        ''' </summary>
        Public Function DllLoginIsActive() As Boolean
            Return pSkatCommon IsNot Nothing
        End Function

#End Region

#Region "Highlight"

        Public Sub selectSkatElementsOnScreen()
        End Sub

        Public Sub selectNoSkatElementsOnScreen()
        End Sub

#End Region

#Region "Erstes öffnen"

        'skatcad.dll da, Bearbeitungslicence vorh., MDB vorh. und Admin/Admin
        Public Shared Function DllIsEnabled(Optional ByVal SendErrMsg As Boolean = False) As Boolean
            ' Performs the 32-bit check only while nothing is enabled yet, it has not succeeded
            ' before, and no shutdown is in progress.
            If Not pDllIsEnabled AndAlso Not pDllIsChecked AndAlso Not pShutDownAcadIsActive Then
                If running32BIT(False) Then pDllIsChecked = True
            End If

            ' Both parts must hold. MdbIsEnabled is evaluated only when pDllIsEnabled is True,
            ' because AndAlso short-circuits.
            Return pDllIsEnabled AndAlso MdbIsEnabled(SendErrMsg)
        End Function

        ''' <summary>
        ''' The result depends only on both tables being present. The message is posted when the
        ''' configuration table is missing, or when the state table is missing and no shutdown is in
        ''' progress.
        ''' </summary>
        Private Shared Function MdbIsEnabled(Optional ByVal SendErrMsg As Boolean = False) As Boolean
            If pMdbConfTable Is Nothing OrElse pMdbSkatStateTable Is Nothing AndAlso Not pShutDownAcadIsActive Then
                MessageAdd2("SkatInt-Funktionen nicht mehr unterstützt, sollte diese Meldung (wider erwarten) erscheinen, kontaktieren Sie bitte Muster Software / hotline@muster-software.example", Nothing, MsgTypes.Err)
            End If
            Return (pMdbConfTable IsNot Nothing AndAlso pMdbSkatStateTable IsNot Nothing)
        End Function

        ''' <summary>
        ''' Returns an empty string unless the name is non-blank, Dir finds the file, and the name
        ''' ends in ".MDB" in any letter case. Otherwise it builds a Jet 4.0 OLE DB string that
        ''' opens the file as Admin with Share Deny None. For "conf.mdb" it starts with
        ''' "Provider=Microsoft.Jet.OLEDB.4.0;User ID=Admin;Data Source=conf.mdb;".
        ''' </summary>
        Private Shared Function getOLEConnectionString(ByVal MDBFullFileName As String) As String
            getOLEConnectionString = ""
            If MDBFullFileName.Trim.Length > 0 AndAlso Dir(MDBFullFileName).Length > 0 AndAlso MDBFullFileName.ToUpper.EndsWith(".MDB") Then
                getOLEConnectionString = getOLEConnectionString & "Provider=Microsoft.Jet.OLEDB.4.0;User ID=Admin;"
                getOLEConnectionString = getOLEConnectionString & "Data Source="
                getOLEConnectionString = getOLEConnectionString & MDBFullFileName & ";"
                getOLEConnectionString = getOLEConnectionString & "Mode=Share Deny None;"
                getOLEConnectionString = getOLEConnectionString & "Extended Properties="""";"
                getOLEConnectionString = getOLEConnectionString & "Jet OLEDB:System database="""";"
                getOLEConnectionString = getOLEConnectionString & "Jet OLEDB:Registry Path="""";"
                getOLEConnectionString = getOLEConnectionString & "Jet OLEDB:Engine Type=5;"
                getOLEConnectionString = getOLEConnectionString & "Jet OLEDB:Database Locking Mode=1;"
                getOLEConnectionString = getOLEConnectionString & "Jet OLEDB:Global Partial Bulk Ops=2;"
                getOLEConnectionString = getOLEConnectionString & "Jet OLEDB:Global Bulk Transactions=1;"
                getOLEConnectionString = getOLEConnectionString & "Jet OLEDB:Create System Database=False;"
                getOLEConnectionString = getOLEConnectionString & "Jet OLEDB:Encrypt Database=False;"
                getOLEConnectionString = getOLEConnectionString & "Jet OLEDB:Don't Copy Locale on Compact=False;"
                getOLEConnectionString = getOLEConnectionString & "Jet OLEDB:Compact Without Replica Repair=False;"
                getOLEConnectionString = getOLEConnectionString & "Jet OLEDB:SFP=False"
            End If
        End Function

#End Region


        'Helper-Class
        Public Class BlInsDefItem
            ''' <summary>
            ''' Holds one row of the symbol configuration table. SkatID starts at -1, and
            ''' addSymbItem caches only items whose ID is 0 or greater.
            ''' </summary>
            Friend SkatID As Integer = -1
            Friend SkatObjType As Integer = -1
            Friend SkatDescription As String = ""
            Friend DwgBlockName As String = ""
            Friend DwgBlockNameFilter As String = ""
            Friend DwgBlocknameBackGround As String = ""
            Friend DwgBlockName_ZoneEndExists As Boolean = False
            Friend DwgBlocknameRotRight As String = ""
            Friend DwgBlocknameRotLeft As String = ""
            Friend DwgBlockLayer As String = ""
            Friend DwgBlockRotDegree As Double = 0
            Friend DwgBlockRotRad As Double = 0
            Friend DwgBlockScaleMultiplicator As Double = 1
            Friend DwgInsOffsetX As Double = 0 '!!muss in MakeDwgScale verrechnet werden
            Friend DwgInsOffsetY As Double = 0 '!!muss in MakeDwgScale verrechnet werden
            Friend DwgAddDrawFunction As String = ""

            ''' <summary>
            ''' Both lists hold KeyValuePair entries added without keys, so repeated names are kept
            ''' and their configuration order is preserved.
            ''' </summary>
            Friend SkatPropsToAtt As New Collection
            Friend DwgAttToSkatProps As New Collection

            ''' <summary>
            ''' The numeric columns use implicit conversion, so DBNull in any of them throws and
            ''' addSymbItem reports the row as failed. The text columns use ToString and become
            ''' empty strings on DBNull.
            ''' </summary>
            Friend Sub New(ByVal ConfigDbRow As DataRow)
                SkatID = ConfigDbRow("Symb_SkatID")
                SkatObjType = ConfigDbRow("Symb_SkatObjType")
                SkatDescription = ConfigDbRow("Symb_Description").ToString
                DwgBlockName = ConfigDbRow("Symb_DwgBlockName").ToString
                DwgBlockNameFilter = ConfigDbRow("Symb_DwgBlockNameFilter").ToString
                DwgBlocknameBackGround = ConfigDbRow("Symb_DwgBlocknameBackGround").ToString
                DwgBlockName_ZoneEndExists = CBool(ConfigDbRow("Symb_DwgBlockName_ZoneEndExists"))
                DwgBlockLayer = ConfigDbRow("Symb_DwgBlockLayer").ToString
                DwgBlockRotDegree = ConfigDbRow("Symb_DwgBlockRotation")
                ' The rotation is stored in both units. A configured rotation of 90 degrees gives
                ' 90/180*π ≈ 1.5708 rad.
                DwgBlockRotRad = DwgBlockRotDegree / 180 * Math.PI
                DwgBlockScaleMultiplicator = ConfigDbRow("Symb_DwgBlockScaleMult")
                DwgInsOffsetX = ConfigDbRow("Symb_HMapInsOffsetX")
                DwgInsOffsetY = ConfigDbRow("Symb_HMapInsOffsetY")
                DwgAddDrawFunction = ConfigDbRow("Symb_DwgDrawFunction").ToString

                'Blocknames aufbereiten: kein Stern (*) und kein WF (?), und einzelne Namen (blabla) mit _SW und _ZoneEnd für Filter ergänzen
                If SkatID > 0 AndAlso DwgBlockNameFilter.Length > 0 Then
                    ' Runs only for SkatID > 0 with a non-empty filter. Each type appends the
                    ' uppercased filter and its _SW variant to its shared list once. Starting from
                    ' an empty Bfst list, the filter "abc" gives ",ABC,ABC_SW", and the leading
                    ' comma is then stripped to leave "ABC,ABC_SW". Types 4 and 5 add nothing to
                    ' the lists here.
                    Select Case SkatObjType
                        Case 0 'Bfst
                            ' The list and the name are both wrapped in commas, so "VZ1" is not
                            ' found inside "VZ10,VZ10_SW" and whole entries are compared.
                            If ("," & BlSearchNames.Bfst & ",").IndexOf("," & DwgBlockNameFilter.ToUpper & ",") < 0 Then
                                BlSearchNames.Bfst &= "," & DwgBlockNameFilter.ToUpper & "," & DwgBlockNameFilter.ToUpper & "_SW"
                                ' A leading comma appears only when the list was empty before the
                                ' append, so one strip is enough.
                                If BlSearchNames.Bfst.StartsWith(",") Then BlSearchNames.Bfst = Mid(BlSearchNames.Bfst, 2)
                            End If
                        Case 1 'Betr
                            If ("," & BlSearchNames.Betr & ",").IndexOf("," & DwgBlockNameFilter.ToUpper & ",") < 0 Then
                                BlSearchNames.Betr &= "," & DwgBlockNameFilter.ToUpper & "," & DwgBlockNameFilter.ToUpper & "_SW"
                                If BlSearchNames.Betr.StartsWith(",") Then BlSearchNames.Betr = Mid(BlSearchNames.Betr, 2)
                            End If
                        Case 2 'Vz
                            If ("," & BlSearchNames.Vz & ",").IndexOf("," & DwgBlockNameFilter.ToUpper & ",") < 0 Then
                                BlSearchNames.Vz &= "," & DwgBlockNameFilter.ToUpper & "," & DwgBlockNameFilter.ToUpper & "_SW"
                                If BlSearchNames.Vz.StartsWith(",") Then BlSearchNames.Vz = Mid(BlSearchNames.Vz, 2)
                                ' Sign types with a zone-end variant also list it. For the filter
                                ' "VZ205" this appends "VZ205_ZONEEND,VZ205_ZONEEND_SW".
                                If DwgBlockName_ZoneEndExists Then
                                    BlSearchNames.Vz &= "," & DwgBlockNameFilter.ToUpper & "_ZONEEND," & DwgBlockNameFilter.ToUpper & "_ZONEEND_SW"
                                    If BlSearchNames.Vz.StartsWith(",") Then BlSearchNames.Vz = Mid(BlSearchNames.Vz, 2)
                                End If
                                'Blocknames Hintergrund
                                If DwgBlocknameBackGround.Trim.Length > 0 AndAlso ("," & BlSearchNames.VzBackGround & ",").IndexOf("," & DwgBlocknameBackGround.ToUpper & ",") < 0 Then
                                    ' The background name is added only when configured, with its
                                    ' own duplicate check against VzBackGround.
                                    BlSearchNames.VzBackGround &= "," & DwgBlocknameBackGround.ToUpper & "," & DwgBlocknameBackGround.ToUpper & "_SW"
                                    If BlSearchNames.VzBackGround.StartsWith(",") Then BlSearchNames.VzBackGround = Mid(BlSearchNames.VzBackGround, 2)
                                End If
                                'Blocknames VzRotation
                                If ("," & BlSearchNames.VzRotation & ",").IndexOf(",VT_VZ_VZ00_ROTLEFT,") < 0 Then
                                    ' These four fixed rotation names are added once, by the first
                                    ' sign-type row, whatever its filter is.
                                    BlSearchNames.VzRotation &= ",VT_VZ_VZ00_ROTLEFT,VT_VZ_VZ00_ROTLEFT_SW,VT_VZ_VZ00_ROTRIGHT,VT_VZ_VZ00_ROTRIGHT_SW"
                                    If BlSearchNames.VzRotation.StartsWith(",") Then BlSearchNames.VzRotation = Mid(BlSearchNames.VzRotation, 2)
                                End If
                                'Hilfsblocknames speichern
                                DwgBlocknameRotRight = "VT_VZ_VZ00_RotRight" 'kein BlockName sondern Tag
                                DwgBlocknameRotLeft = "VT_VZ_VZ00_RotLeft" 'kein BlockName sondern Tag
                            End If
                        Case 3 'Punkt
                            ' Point markings fill only BMPoint, which BMAll later combines with
                            ' the line and area lists.
                            If ("," & BlSearchNames.BMPoint & ",").IndexOf("," & DwgBlockNameFilter.ToUpper & ",") < 0 Then
                                BlSearchNames.BMPoint &= "," & DwgBlockNameFilter.ToUpper & "," & DwgBlockNameFilter.ToUpper & "_SW"
                                If BlSearchNames.BMPoint.StartsWith(",") Then BlSearchNames.BMPoint = Mid(BlSearchNames.BMPoint, 2)
                            End If
                    End Select
                End If

                'Skat-Props mit SkatPropsToAtt füllen
                Dim TmpStr = ConfigDbRow("Symb_SkatPropsToAtt").ToString
                ' Entries are separated by "|". An entry without "=", or one whose "=" is its
                ' first character, is skipped, so "a=b|c|=d" keeps only "a=b". The name is trimmed
                ' and uppercased, and an entry whose name or value ends up empty is dropped.
                If TmpStr IsNot Nothing AndAlso TmpStr.Trim.Length > 0 Then
                    Dim SplitArr() As String = TmpStr.Split("|"c)
                    For Each TmpEntry As String In SplitArr
                        If TmpEntry.Trim.Length > 0 AndAlso TmpEntry.IndexOf("="c) > 0 Then
                            Dim SkatPropName = TORTERIO_StringPart(TmpEntry, 0, "=").Trim.ToUpper
                            Dim SkatPropValue = TORTERIO_StringPart(TmpEntry, -1, "=").Trim
                            If SkatPropName.Length > 0 AndAlso SkatPropValue.Length > 0 Then
                                If SkatPropsToAtt Is Nothing Then SkatPropsToAtt = New Collection
                                Dim TmpVal = New KeyValuePair(Of String, String)(SkatPropName, SkatPropValue)
                                SkatPropsToAtt.Add(TmpVal)
                            End If
                        End If
                    Next
                End If

                'DwgAtt-Props mit DwgAttToSkatProps füllen
                TmpStr = ConfigDbRow("Symb_DwgAttToSkatProps").ToString
                ' Parsed the same way as Symb_SkatPropsToAtt, except that the attribute name keeps
                ' its case.
                If TmpStr IsNot Nothing AndAlso TmpStr.Trim.Length > 0 Then
                    Dim SplitArr() As String = TmpStr.Split("|"c)
                    For Each TmpEntry As String In SplitArr
                        If TmpEntry.Trim.Length > 0 AndAlso TmpEntry.IndexOf("="c) > 0 Then
                            Dim AttName = TORTERIO_StringPart(TmpEntry, 0, "=").Trim
                            Dim AttPropName = TORTERIO_StringPart(TmpEntry, -1, "=").Trim
                            If AttName.Length > 0 AndAlso AttPropName.Length > 0 Then
                                If DwgAttToSkatProps Is Nothing Then DwgAttToSkatProps = New Collection
                                Dim TmpVal As New KeyValuePair(Of String, String)(AttName, AttPropName)
                                DwgAttToSkatProps.Add(TmpVal)
                            End If
                        End If
                    Next
                End If
            End Sub

            ''' <summary>
            ''' Starts from the uniform factor CurrentDwgScale/1000, applies the setting for the
            ''' object type, then applies the row's multiplier if it is positive. With scale 500, a
            ''' VZ setting of 2 and a multiplier of 1.5, the result is 0.5*2*1.5 = 1.5 on all axes.
            ''' Types 3 and above get no setting factor, and a multiplier of 0 or less is ignored.
            ''' </summary>
            Friend Function getScale() As Scale3d
                getScale = (New Scale3d(1, 1, 1) * (CurrentDwgScale / 1000))

                'Lokal modifizieren
                Select Case SkatObjType
                    Case 0 'Bfst
                        getScale *= My.Settings.HMapVerk_ScaleBef()
                    Case 1 'Betr
                        getScale *= My.Settings.HMapVerk_ScaleBetr()
                    Case 2 'Vz
                        getScale *= My.Settings.HMapVerk_ScaleVZ()
                End Select

                'DwgBlockScaleMultiplicator anwenden, wenn eingetragen
                If DwgBlockScaleMultiplicator > 0 Then
                    getScale *= DwgBlockScaleMultiplicator
                End If
            End Function

            ''' <summary>
            ''' Both the direction and the configured rotation are in degrees. A direction of 80
            ''' with a configured rotation of 10 gives 90/180*π ≈ 1.5708 rad.
            ''' </summary>
            Friend Function getRotationRad(ByVal SkatRichtung As Double) As Double
                getRotationRad = ((SkatRichtung + DwgBlockRotDegree) / 180 * Math.PI)
            End Function

            Friend Function fillAttributes(ByRef TrAct As Transaction,
                                       ByRef BlRef As BlockReference,
                                       ByRef SkatObj As Object, ByRef SkatObjType As Type,
                                       ByVal SkatBfstID As Integer,
                                       Optional ByVal SkatBetrID As Integer = -1,
                                       Optional ByVal SkatVzID As Integer = -1,
                                       Optional ByVal SendErrMsg As Boolean = True) As Boolean
                Dim RVal As Boolean = True

                MessageAdd2("SkatInt-Funktionen nicht mehr unterstützt, sollte diese Meldung (wider erwarten) erscheinen, kontaktieren Sie bitte Muster Software / hotline@muster-software.example", Nothing, MsgTypes.Err)

                Return RVal
            End Function

            Friend Function fillSkatProperties(ByRef TrAct As Transaction,
                                           ByRef BlRef As BlockReference,
                                           ByRef SkatObj As Object, ByRef SkatObjType As Type,
                                           ByVal SkatBfstID As Integer,
                                           Optional ByVal SkatBetrID As Integer = -1,
                                           Optional ByVal SkatVzID As Integer = -1,
                                           Optional ByVal SendErrMsg As Boolean = True) As Boolean
                Dim RVal As Boolean = True

                MessageAdd2("SkatInt-Funktionen nicht mehr unterstützt, sollte diese Meldung (wider erwarten) erscheinen, kontaktieren Sie bitte Muster Software / hotline@muster-software.example", Nothing, MsgTypes.Err)

                Return RVal
            End Function

            ''' <summary>
            ''' Replaces each "&lt;&lt;Name&gt;&gt;" placeholder with a value taken from the block
            ''' reference. The source is returned unchanged when there is no transaction, no
            ''' attribute, a blank source or no "&lt;&lt;". For example, "Nr &lt;&lt;NR&gt;&gt; km"
            ''' with NR = "12" splits into "Nr " and "NR&gt;&gt; km". The second piece becomes "12
            ''' km", and the joined result is "Nr 12 km".
            ''' </summary>
            Private Function fillFormulaStr(ByRef TrAct As Transaction,
                                            ByRef BlRef As BlockReference,
                                            ByVal SourceStr As String) As String

                Dim RVal As String = SourceStr

                If TrAct IsNot Nothing AndAlso BlRef IsNot Nothing AndAlso BlRef.AttributeCollection IsNot Nothing AndAlso
                    BlRef.AttributeCollection.Count > 0 AndAlso
                    SourceStr IsNot Nothing AndAlso SourceStr.Trim.Length > 0 AndAlso
                    SourceStr.IndexOf("<<") >= 0 Then 'minimaler Aufwand

                    Try
                        Dim TmpArray As String() = Split(SourceStr, "<<")
                        For TmpArrayIndex As Integer = 0 To TmpArray.GetUpperBound(0)
                            Dim TmpArrayEntry As String = TmpArray(TmpArrayIndex)
                            ' A piece without ">>" is copied unchanged. The first piece, the text
                            ' before any "<<", always takes this path.
                            If TmpArrayEntry.IndexOf(">>") >= 0 Then
                                'Erster Eintrag = Atttributname?
                                Dim AttName As String = TORTERIO_StringPart(TmpArrayEntry, 0, ">>").Trim
                                If AttName.Length > 0 Then
                                    ' This case is tested before "$IF", so a name that matches
                                    ' "$BLNAME$*" never reaches the condition branch.
                                    If AttName.ToUpper Like "$BLNAME$*" Then
                                        Dim BlName As String = getBlockName(TrAct, BlRef, False).ToUpper
                                        ' "$BLNAME$A$B" splits into "", "BLNAME", "A" and "B".
                                        ' Part 2 is the start marker searched for in the block
                                        ' name, and the optional part 3 is the end marker.
                                        Dim TmpArr2 As String() = AttName.ToUpper.Split("$"c)
                                        Dim TmpValue As String = ""
                                        If TmpArr2.GetUpperBound(0) >= 2 Then
                                            If BlName.IndexOf(TmpArr2(2).ToUpper) >= 0 Then
                                                TmpValue = TORTERIO_StringPart(BlName.ToUpper, 1, TmpArr2(2).ToUpper)
                                                If TmpArr2.GetUpperBound(0) >= 3 Then
                                                    If TmpValue.IndexOf(TmpArr2(3).ToUpper) >= 0 Then TmpValue = TORTERIO_StringPart(TmpValue, 0, TmpArr2(3).ToUpper)
                                                End If
                                            End If
                                        End If
                                        If TmpValue.Length > 0 Then
                                            ' On success the whole piece is replaced, including
                                            ' any text after ">>".
                                            TmpArrayEntry = TmpValue
                                        Else
                                            MessageAdd2("Fehler beim Auswerten von Kreuzungs-/Pfeilcode (BlockHandle: &h" & Hex(BlRef.Handle.Value) & ", RStr: '" & SourceStr & "')", Nothing, MsgTypes.Err)
                                        End If

                                    ElseIf AttName.ToUpper.IndexOf("$IF") >= 0 Then
                                        'Bedingungen auswerten 
                                        Dim TmpArr2 As String() = AttName.ToUpper.Split("$"c)
                                        Dim TmpAttValue As String = ""
                                        If TmpArr2.GetUpperBound(0) >= 0 Then TmpAttValue = BlockRefGetAttValue(TrAct, BlRef.AttributeCollection, TmpArr2(0).Trim)
                                        If TmpArr2.GetUpperBound(0) >= 2 Then
                                            If TmpArr2(1).Trim = "IFNOTEND" Then
                                                If Not TmpAttValue.ToUpper.EndsWith(TmpArr2(2).ToUpper) Then
                                                    TmpArrayEntry = TmpAttValue
                                                End If
                                            ElseIf TmpArr2(1).Trim = "IFEND" Then
                                                If TmpAttValue.ToUpper.EndsWith(TmpArr2(2).ToUpper) Then
                                                    TmpArrayEntry = TmpAttValue
                                                End If
                                            End If
                                        End If

                                    ElseIf AttName.ToUpper = "TXT1-TXT19" Then
                                        'Bundlas Textblock von TXT1 weg jeweils mit Zeilenumbruch und Zeilenzähler informiert (wichtig: am anfang noch ein Umbruch vor TXT1)
                                        Dim TmpVal As String = ""
                                        ' Walks from TXT19 down to TXT2 and prepends each value
                                        ' followed by a line feed. Empty lines are skipped only
                                        ' until the first non-empty line is found from the end, so
                                        ' empty lines between texts are kept. With TXT1 = "A",
                                        ' TXT2 = "B" and the rest empty, TmpVal becomes "B" plus a
                                        ' line feed.
                                        For i As Integer = 19 To 2 Step -1
                                            Dim TmpStr As String = BlockRefGetAttValue(TrAct, BlRef.AttributeCollection, "TXT" & i.ToString)
                                            If (TmpStr Is Nothing OrElse TmpStr.Trim.Length <= 0) AndAlso Not TmpVal.Length > 0 Then
                                                'leere, endständige Einträge unterdrücken
                                            Else
                                                TmpVal = TmpStr & vbLf & TmpVal
                                            End If
                                        Next
                                        ' TXT1 is always placed first, so the text reads "A", line
                                        ' feed, "B", line feed. The Left call below removes the
                                        ' final line feed, which gives "A", line feed, "B".
                                        TmpVal = BlockRefGetAttValue(TrAct, BlRef.AttributeCollection, "TXT1") & vbLf & TmpVal
                                        TmpArrayEntry = Replace(TmpArrayEntry, AttName & ">>", Left(TmpVal, TmpVal.Length - 1), , , CompareMethod.Text)

                                    Else
                                        ' CompareMethod.Text makes the match of "Name>>"
                                        ' case-insensitive, and any text after ">>" in the piece
                                        ' is kept.
                                        TmpArrayEntry = Replace(TmpArrayEntry, AttName & ">>", BlockRefGetAttValue(TrAct, BlRef.AttributeCollection, AttName), , , CompareMethod.Text)
                                    End If
                                End If
                            End If
                            TmpArray(TmpArrayIndex) = TmpArrayEntry
                        Next

                        ' Joining with an empty separator removes every "<<" marker, including an
                        ' unmatched one, so "a<<b" becomes "ab".
                        RVal = Join(TmpArray, "")

                    Catch ex As Exception
                        ' RVal is assigned only after a successful join, so an exception returns
                        ' the original SourceStr.
                        MessageAdd("Unbekannter Fehler beim Auswerten von Blockattributen (BlockHandle: &h" & Hex(BlRef.Handle.Value) & ", RStr: '" & SourceStr & "')", "TORTERIO.HMap.HMapVerkDB.HMapSkatInt.fillFormulaStr", ex, MsgTypes.Err)
                    End Try
                End If

                Return RVal
            End Function

            ''rechnet den BlockRef auf den korrekten Maßstab (DwgBlockScaleMultiplicator, VzGroupSizeAdd ... AttRef/Text müssen dabei am BlockRef angepasst sein, ggf innerhalt einer TA z.B. bei: createPointblRef
            ''_ZoneEnd wird im Aufruser gemacht um das Oberflächlayoutverabreitung der VZ in der Main zu ermöglichen
            ''Return-Blockreference ist im modelspace oder ein evtl. ModSp-blRef zusamengefasst wurde
            Public Shared Function drawExtentsBlRef(ByRef AcadDoc As Document, ByRef TrAct As Transaction, ByRef ModSp As BlockTableRecord,
                                                    ByRef VzBlRef As BlockReference, ByRef BgBlockname As String, ByRef LayerID As ObjectId,
                                                    ByVal IncludeMaxXfromAttRef As Boolean) As BlockReference
                ' Returns Nothing unless a background block name is given. Otherwise it measures
                ' the sign in its own block space, inserts the background frame around it, links
                ' the frame through the VZHANDLE attribute, and moves the frame back with the
                ' sign's transform. The sign's transform is always restored in Finally.
                drawExtentsBlRef = Nothing
                If BgBlockname IsNot Nothing AndAlso BgBlockname.Length > 0 Then
                    ' Saves the transform before anything changes. Applying its inverse puts the
                    ' sign at the origin with unit scale and no rotation, so attribute positions
                    ' become comparable with the block definition's extents.
                    Dim VzBlRef_BckTransForm = VzBlRef.BlockTransform
                    Dim VzBlRef_unscaled = VzBlRef
                    Dim VzBlRef_unscaled_isOpen As Boolean = False
                    Try
                        'fium darstellen in Hmap: der einfachste weg: ref zurechtrücken (Block.BlockTransform in abstimmung mit db)
                        If Not VzBlRef_unscaled.IsWriteEnabled Then VzBlRef_unscaled = CType(getObjectByObjectID(TrAct, VzBlRef.ObjectId, OpenMode.ForWrite), BlockReference)
                        VzBlRef_unscaled.TransformBy(VzBlRef_BckTransForm.Inverse)
                        ' The flag is set only after the inverse has been applied, so Finally
                        ' never applies the forward transform to a reference that was not moved.
                        VzBlRef_unscaled_isOpen = True

                        'Exents selbst messen
                        Dim TmpVzBlRef As New BlockReference(Point3d.Origin, VzBlRef.BlockTableRecord)
                        Dim ExtSize As Extents3d = getAcadOrigExtents3D(TmpVzBlRef)
                        TmpVzBlRef.Dispose()

                        ' Extends only the X range, to the right edge of the untransformed sign's
                        ' own extents, and keeps Y at 0 so the vertical range is unchanged.
                        If IncludeMaxXfromAttRef Then ExtSize.AddPoint(New Point3d(getAcadOrigExtents3D(VzBlRef_unscaled).MaxPoint.X, 0, 0))

                        'Kompletten Text einbeziehen
                        Dim TxtHeight As Double = 0
                        If VzBlRef_unscaled.AttributeCollection IsNot Nothing Then
                            ' Each non-empty TXT* attribute widens the box from half its height
                            ' below its position to a full height above. A position Y of 2 with
                            ' height 0.4 covers 1.8 to 2.4. TxtHeight ends up holding the height
                            ' of the last such attribute.
                            For Each attId As ObjectId In VzBlRef_unscaled.AttributeCollection
                                Dim TmpAttRef As AttributeReference = CType(getObjectByObjectID(TrAct, attId, OpenMode.ForWrite), AttributeReference)
                                If TmpAttRef.Tag Like "TXT*" Then
                                    If TmpAttRef.TextString IsNot Nothing AndAlso TmpAttRef.TextString.Trim.Length > 0 Then
                                        Dim TmpPos As Point3d = getTextPositionPoint(TmpAttRef)
                                        TxtHeight = TmpAttRef.Height
                                        ExtSize.AddPoint(New Point3d(TmpPos.X, TmpPos.Y - TxtHeight * 0.5, 0)) 'Punkt.Y für Groß- und Kleinschreibbuchstaben
                                        ExtSize.AddPoint(New Point3d(TmpPos.X, TmpPos.Y + TxtHeight, 0)) 'Punkt.Y für beistrichelbuchstaben
                                    End If
                                End If
                            Next
                        End If

                        'Groupblock insert
                        Dim BlRefFullName As String = BlockNameToFullName(TrAct, AcadDoc, BgBlockname, getHMapVerkehrSymbPaths, True)
                        ' The frame is centred on the box and raised by TxtHeight*0.1. A box from
                        ' (0,0) to (4,2) with TxtHeight 0.5 gives an insert point of (2, 1.05).
                        Dim BlInsertPosition As Point3d = New Point3d((ExtSize.MinPoint.X + ExtSize.MaxPoint.X) / 2, ((ExtSize.MinPoint.Y + ExtSize.MaxPoint.Y) / 2) + (TxtHeight * VzGroupSizeAdd), 0)
                        Dim VzBackGroundSizeAdd_im_Mstab As Double = VzBackGroundSizeAdd * CurrentDwgScale / 1000
                        ' The block is scaled to the box size plus the margin, then by 1.01. A 4
                        ' by 2 box at drawing scale 1000 gives (4.05, 2.05, 1) * 1.01 = (4.0905,
                        ' 2.0705, 1.01).
                        Dim BlInsertScale As Scale3d = New Scale3d(Math.Abs(ExtSize.MaxPoint.X - ExtSize.MinPoint.X) + VzBackGroundSizeAdd_im_Mstab, Math.Abs(ExtSize.MaxPoint.Y - ExtSize.MinPoint.Y) + VzBackGroundSizeAdd_im_Mstab, 1) * 1.01
                        Dim TmpBlId As ObjectId = BlockRefInsert(TrAct, AcadDoc, ModSp, BlRefFullName, BlInsertPosition, LayerID,
                                                                 BlInsertScale, 0, True, MsgTypes.Err)
                        If TmpBlId.IsValid Then
                            Dim TmpBlref As BlockReference = CType(getObjectByObjectID(TrAct, TmpBlId, OpenMode.ForWrite), BlockReference)
                            ' The frame is moved into place only after the sign's hex handle has
                            ' been written. If the attribute cannot be set, the frame is erased
                            ' and Nothing is returned.
                            If BlockRefSetAttValue(TrAct, TmpBlref.AttributeCollection, "VZHANDLE", Hex(VzBlRef_unscaled.Handle.Value), False, False) Then
                                TmpBlref.TransformBy(VzBlRef_BckTransForm)
                                drawExtentsBlRef = TmpBlref
                            Else
                                TmpBlref.Erase()
                                MessageAdd("Fehler bei Hintergrundblock-Attribut setzen für VZ-Handle: &h" & Hex(VzBlRef_unscaled.Handle.Value), "TORTERIO.HMap.HMapVerkDB.HMapSkatInt.BlNames.drawExtentsBlRef", Nothing, MsgTypes.Err)
                            End If
                        Else
                            MessageAdd("Fehler bei Hintergrundblock erzeugen für VZ-Handle: &h" & Hex(VzBlRef_unscaled.Handle.Value), "TORTERIO.HMap.HMapVerkDB.HMapSkatInt.BlNames.drawExtentsBlRef", Nothing, MsgTypes.Err)
                        End If

                    Catch ex As Exception
                        MessageAdd("Unbekannter Fehler bei setzen des Rahmenblocks", "TORTERIO.HMap.HMapVerkDB.HMapSkatInt.BlNames.drawExtentsBlRef", ex, MsgTypes.Err)
                    Finally
                        ' Restores the sign to its original placement whether or not the insert
                        ' succeeded.
                        If VzBlRef_unscaled_isOpen Then VzBlRef_unscaled.TransformBy(VzBlRef_BckTransForm)
                    End Try

                    If drawExtentsBlRef IsNot Nothing Then
                        ' setObjectDrawOrder is called on the sign only when a frame was actually
                        ' created.
                        setObjectDrawOrder(AcadDoc, VzBlRef.ObjectId, False, True, False)
                    End If
                End If
            End Function

            ''rechnet den BlockRef auf den korrekten Maßstab (DwgBlockScaleMultiplicator, VzGroupSizeAdd ... AttRef/Text müssen dabei am BlockRef angepasst sein, ggf innerhalt einer TA z.B. bei: createPointblRef
            ''_ZoneEnd wird im Aufruser gemacht um das Oberflächlayoutverabreitung der VZ in der Main zu ermöglichen
            ''Return-Blockreference ist im modelspace oder ein evtl. ModSp-blRef zusamengefasst wurde
            Public Shared Function drawGroupBlRef(ByRef AcadDoc As Document, ByRef TrAct As Transaction, ByRef ModSp As BlockTableRecord,
                                                  ByRef GroupBlockname As String, ByRef VzBlRef As BlockReference,
                                                  ByRef GroupBlRef As BlockReference, ByRef GroupBlRef_ZoneEnd As BlockReference,
                                                  Optional ByVal GroupID As Integer = -1, Optional ByVal setZoneEnd As Boolean = False) As BlockReference
                ' Passes Nothing for SkatVz, so the group block name gets no state suffix.
                Return drawGroupBlRef2(AcadDoc, TrAct, ModSp, GroupBlockname, VzBlRef, GroupBlRef, GroupBlRef_ZoneEnd, Nothing, GroupID, setZoneEnd)
            End Function

            Public Shared Function drawGroupBlRef2(ByRef AcadDoc As Document, ByRef TrAct As Transaction, ByRef ModSp As BlockTableRecord,
                                                    ByRef GroupBlockname As String, ByRef VzBlRef As BlockReference,
                                                    ByRef GroupBlRef As BlockReference, ByRef GroupBlRef_ZoneEnd As BlockReference,
                                                    ByVal SkatVz As Object,
                                                    Optional ByVal GroupID As Integer = -1, Optional ByVal setZoneEnd As Boolean = False) As BlockReference
                ' Creates a group frame around the sign, or enlarges an existing one so it also
                ' covers the sign. It can also position a zone-end block on the group. The return
                ' value is the group reference. The ByRef GroupBlRef is not reassigned, but the
                ' ByRef GroupBlRef_ZoneEnd is.
                drawGroupBlRef2 = Nothing
                Dim VzBlRef_unscaled = VzBlRef
                Dim GroupBlRef_unscaled = GroupBlRef
                Dim VzBlRef_unscaled_isOpen As Boolean = False
                ' A zero scale marks that the sign's scale was not changed. Finally checks it to
                ' decide between restoring the original scale and setting the draw order.
                Dim VzBlRef_origScale As Scale3d = New Scale3d(0, 0, 0)
                Dim VzBlRef_BckTransForm As Matrix3d = Nothing

                Try
                    'Sonderfall: einseitig skalierte BlockReferences (z.B. VKRE_GSI) auf passenden (linken 2. verkehrsraumbefehlartenstrich referenzierten) einheitlichen Maßstab bringen, die Unterschiede werden über die Tralistion kompensiert
                    If Not VzBlRef_unscaled.IsWriteEnabled Then VzBlRef_unscaled = CType(getObjectByObjectID(TrAct, VzBlRef.ObjectId, OpenMode.ForWrite), BlockReference)
                    ' A sign whose X scale differs from Y or Z by more than 0.0001 is temporarily
                    ' made uniform using its Y factor. For example, (2,1,1) becomes (1,1,1) and is
                    ' restored at the end.
                    If Math.Abs(VzBlRef_unscaled.ScaleFactors.X - VzBlRef_unscaled.ScaleFactors.Y) > 0.0001 OrElse
                        Math.Abs(VzBlRef_unscaled.ScaleFactors.X - VzBlRef_unscaled.ScaleFactors.Z) > 0.0001 Then
                        VzBlRef_origScale = VzBlRef_unscaled.ScaleFactors
                        VzBlRef_unscaled.ScaleFactors = New Scale3d(VzBlRef_unscaled.ScaleFactors.Y, VzBlRef_unscaled.ScaleFactors.Y, VzBlRef_unscaled.ScaleFactors.Y)
                    End If

                    'fium darstellen in Hmap: der einfachste weg: ref zurechtrücken (Block.BlockTransform in abstimmung mit db)
                    VzBlRef_BckTransForm = VzBlRef_unscaled.BlockTransform

                    If GroupBlRef_unscaled IsNot Nothing Then
                        ' An existing group is opened for write here because Finally transforms it
                        ' and writes its GROUP attribute.
                        If Not GroupBlRef_unscaled.IsWriteEnabled Then GroupBlRef_unscaled = CType(getObjectByObjectID(TrAct, GroupBlRef_unscaled.ObjectId, OpenMode.ForWrite), BlockReference)
                    End If

                    ' From here on the sign sits in its own block space. Finally reverses this
                    ' step when the flag is set.
                    VzBlRef_unscaled.TransformBy(VzBlRef_BckTransForm.Inverse)
                    VzBlRef_unscaled_isOpen = True
                    ' Copies the position and scale of the now-untransformed sign, so the measured
                    ' extents match the sign as placed in block space.
                    Dim TmpVzBlRef As New BlockReference(VzBlRef_unscaled.Position, VzBlRef_unscaled.BlockTableRecord)
                    TmpVzBlRef.ScaleFactors = VzBlRef_unscaled.ScaleFactors
                    Dim ExtSize As Extents3d = getAcadOrigExtents3D(TmpVzBlRef)
                    TmpVzBlRef.Dispose()

                    ' A new group is centred on the sign's extents on the sign's layer and scaled
                    ' to them times 1.01, with no added margin. Extents from (-1,-0.5) to (3,1.5)
                    ' give centre (1,0.5) and scale (4.04, 2.02, 1.01).
                    If GroupBlRef_unscaled Is Nothing Then
                        'Groupblock neu erzeugen
                        Dim TmpGroupBlockname As String = GroupBlockname
                        ' Vsch_status is read late-bound from SkatVz and converted with CInt. An
                        ' unknown status leaves the base name and posts an error.
                        If SkatVz IsNot Nothing Then TmpGroupBlockname = SkatStates.getBlockName(GroupBlockname, CInt(SkatVz.Vsch_status))
                        Dim BlRefFullName As String = BlockNameToFullName(TrAct, AcadDoc, TmpGroupBlockname, getHMapVerkehrSymbPaths, True)
                        Dim BlId As ObjectId = BlockRefInsert(TrAct, AcadDoc, ModSp, BlRefFullName,
                                                              New Point3d((ExtSize.MinPoint.X + ExtSize.MaxPoint.X) / 2, (ExtSize.MinPoint.Y + ExtSize.MaxPoint.Y) / 2, 0),
                                                              VzBlRef_unscaled.LayerId, New Scale3d(Math.Abs(ExtSize.MaxPoint.X - ExtSize.MinPoint.X), Math.Abs(ExtSize.MaxPoint.Y - ExtSize.MinPoint.Y), 1) * 1.01, 0, True, MsgTypes.Err)
                        If BlId.IsValid Then GroupBlRef_unscaled = CType(getObjectByObjectID(TrAct, BlId, OpenMode.ForWrite), BlockReference)
                    Else
                        'Groupblock schon vorhanden mit werten beschicken
                        GroupBlRef_unscaled.TransformBy(VzBlRef_BckTransForm.Inverse)
                        ' The existing group has been moved by the same inverse, so its extents
                        ' are in the sign's block space and can be merged with the sign's extents.
                        Dim ExtSize2 As Extents3d = getAcadOrigExtents3D(GroupBlRef_unscaled)
                        ExtSize.AddPoint(ExtSize2.MinPoint)
                        ExtSize.AddPoint(ExtSize2.MaxPoint)
                        GroupBlRef_unscaled.Position = New Point3d((ExtSize.MinPoint.X + ExtSize.MaxPoint.X) / 2, (ExtSize.MinPoint.Y + ExtSize.MaxPoint.Y) / 2, 0)
                        ' Unlike a new group, a resized group gets the margin. At drawing scale
                        ' 1000 that adds 0.1 to both sides of the size before the 1.01 factor.
                        Dim VzGroupSizeAdd_im_Mstab As Double = VzGroupSizeAdd * CurrentDwgScale / 1000
                        GroupBlRef_unscaled.ScaleFactors = New Scale3d(Math.Abs(ExtSize.MaxPoint.X - ExtSize.MinPoint.X) + VzGroupSizeAdd_im_Mstab, Math.Abs(ExtSize.MaxPoint.Y - ExtSize.MinPoint.Y) + VzGroupSizeAdd_im_Mstab, 1) * 1.01
                    End If
                    ' The return value is assigned here, but the group is moved back to drawing
                    ' space only in Finally.
                    drawGroupBlRef2 = GroupBlRef_unscaled

                Catch ex As Exception
                    MessageAdd("Unbekannter Fehler bei setzen des Gruppierungsblocks", "TORTERIO.HMap.HMapVerkDB.HMapSkatInt.BlNames.drawGroupBlRef", ex, MsgTypes.Err)
                Finally
                    ' Everything is restored here, so an exception in the Try block still leaves
                    ' the sign and the group in drawing coordinates.
                    If VzBlRef_unscaled_isOpen Then
                        VzBlRef_unscaled.TransformBy(VzBlRef_BckTransForm)
                        If Not VzBlRef_origScale.IsEqualTo(New Scale3d(0, 0, 0)) Then
                            VzBlRef_unscaled.ScaleFactors = VzBlRef_origScale 'REihenfolge ist wichtig, rückrechnung auf Originalmaßstab erfolgt zuletzt
                        Else
                            setObjectDrawOrder(AcadDoc, VzBlRef_unscaled.ObjectId, False, True, False)
                        End If
                        If GroupBlRef_unscaled IsNot Nothing Then
                            'rechts BlRef zurückrechnen (aufpassen nicht in der obigen If..Then-Anweisung)
                            GroupBlRef_unscaled.TransformBy(VzBlRef_BckTransForm)
                            ' The default GroupID of -1 skips writing the GROUP attribute.
                            If Not GroupID < 0 Then BlockRefSetAttValue(TrAct, GroupBlRef_unscaled.AttributeCollection, "GROUP", GroupID.ToString, False, False)
                            'Zone_End-Blockreference (Sonderhandling: analog zu den group-blocks und dynamisch erzeugte blocks, da Initblock im Layer AKT-TRASSE eingefügt wird
                            If setZoneEnd Then
                                ' A new zone-end block uses the base group name plus "_ZoneEnd"
                                ' with no state suffix. It is inserted at the origin with unit
                                ' scale and then given the group's exact BlockTransform.
                                If GroupBlRef_ZoneEnd Is Nothing Then
                                    'Einfügen und GroupBlRef_ZoneEnd zuweisen
                                    Dim BlRefFullName As String = BlockNameToFullName(TrAct, AcadDoc, GroupBlockname & "_ZoneEnd", getHMapVerkehrSymbPaths, True)
                                    Dim BlId As ObjectId = BlockRefInsert(TrAct, AcadDoc, ModSp, BlRefFullName, New Point3d(0.0, 0.0, 0.0), VzBlRef_unscaled.LayerId, New Scale3d(1, 1, 1), 0, True, MsgTypes.Err)
                                    If BlId.IsValid Then
                                        Dim TmpBlRef = CType(getObjectByObjectID(TrAct, BlId, OpenMode.ForWrite), BlockReference)
                                        TmpBlRef.BlockTransform = GroupBlRef_unscaled.BlockTransform 'BlRef verschieben
                                        GroupBlRef_ZoneEnd = TmpBlRef
                                    End If
                                Else
                                    ' An existing zone-end block is reopened for write and
                                    ' realigned to the group's final transform.
                                    Dim TmpBlRef As BlockReference = CType(getObjectByObjectID(TrAct, GroupBlRef_ZoneEnd.ObjectId, OpenMode.ForWrite), BlockReference)
                                    TmpBlRef.BlockTransform = GroupBlRef_unscaled.BlockTransform 'BlRef verschieben
                                    GroupBlRef_ZoneEnd = TmpBlRef
                                End If
                                If GroupBlRef_ZoneEnd IsNot Nothing Then 'Kann auch sein, dass geht...
                                    setObjectDrawOrder(AcadDoc, GroupBlRef_ZoneEnd.ObjectId, False, True, False)
                                End If
                            End If
                        End If
                    End If
                End Try
            End Function


            ''' <summary>
            ''' Measures the block definition through a temporary reference at the origin, so the
            ''' reference's own scale and rotation are ignored. Extents from (-1,0,0) to (3,2,0)
            ''' give (4,2,0). A Nothing reference returns the zero vector.
            ''' </summary>
            Friend Shared Function getBlSizeUnscaled(ByRef BlRef As BlockReference) As Vector3d
                getBlSizeUnscaled = New Vector3d(0, 0, 0)

                If BlRef IsNot Nothing Then
                    'aus Entity ermitteln
                    Dim TmpVzBlRef As New BlockReference(Point3d.Origin, BlRef.BlockTableRecord)
                    Dim ExtSize As Extents3d = getAcadOrigExtents3D(TmpVzBlRef)
                    getBlSizeUnscaled = New Vector3d(ExtSize.MaxPoint.X - ExtSize.MinPoint.X, ExtSize.MaxPoint.Y - ExtSize.MinPoint.Y, ExtSize.MaxPoint.Z - ExtSize.MinPoint.Z)
                    TmpVzBlRef.Dispose()
                End If
            End Function


            'Liste mit allen Namen
            Friend Class BlSearchNames
                ''' <summary>
                ''' Each field is an uppercase, comma-separated list without a leading comma, built
                ''' by BlInsDefItem's constructor. The lists are shared by all items and reset only
                ''' by clear.
                ''' </summary>
                Friend Shared Bfst As String = ""
                Friend Shared Betr As String = ""
                Friend Shared Vz As String = ""
                Friend Shared VzBackGround As String = ""
                Friend Shared VzRotation As String = ""
                Friend Shared BMPoint As String = ""
                Friend Shared BMLine As String = ""
                Friend Shared BMArea As String = ""

                ''' <summary>
                ''' When all three lists are empty the concatenation is ",", which collapses and is
                ''' then returned as "". Lists "A", "B" and "C" give "A,B,C".
                ''' </summary>
                Friend Shared Function BMAll() As String
                    'Alle bodenmarkierungen zusammen zurückgeben und nach möglichen Fehleinträgen bereinigen
                    BMAll = (BMPoint & "," & BMLine & "," & BMArea).Replace(",,", ",")
                    If BMAll.Replace(",", "").Trim.Length = 0 Then BMAll = ""
                End Function

                Friend Shared Sub clear()
                    Bfst = ""
                    Betr = ""
                    Vz = ""
                    VzBackGround = ""
                    VzRotation = ""
                    BMPoint = ""
                    BMLine = ""
                    BMArea = ""
                End Sub
            End Class

            ''' <summary>
            ''' Mirrors addStateItem. An ID of 0 or greater is cached and the first item for an ID
            ''' wins. Building a rejected duplicate still touches BlSearchNames, but their own
            ''' duplicate checks keep those lists unchanged.
            ''' </summary>
            Friend Shared Function addSymbItem(ByRef ConfigDbRow As DataRow) As Boolean
                Dim RVal As Boolean = True

                Try
                    If ConfigDbRow IsNot Nothing Then
                        'neuen BlockSymbDef-Eintrag anfügen
                        Dim NewItem As New BlInsDefItem(ConfigDbRow)
                        If NewItem IsNot Nothing AndAlso NewItem.SkatID >= 0 Then
                            If BlInsNames Is Nothing Then BlInsNames = New Collection
                            If Not BlInsNames.Contains(NewItem.SkatID.ToString) Then BlInsNames.Add(NewItem, NewItem.SkatID.ToString)
                        End If
                    Else
                        RVal = False
                    End If
                Catch ex As Exception
                    MessageAdd("Fehler beim Hinzufügen eines Datensatzes aus der ConfigDB zum internen Cache", "TORTERIO.HMap.HMapVerkDB.HMapSkatInt.BlNames.BlInsNameItem.AddItem", ex, MsgTypes.Err)
                    RVal = False
                End Try

                Return RVal
            End Function

            ''' <summary>
            ''' Returns Nothing when the cache was never filled or has no entry for the ID.
            ''' </summary>
            Friend Shared Function findSymbItem(ByVal SkatSymbID As Integer) As BlInsDefItem
                findSymbItem = Nothing
                If BlInsNames IsNot Nothing AndAlso BlInsNames.Contains(SkatSymbID.ToString) Then findSymbItem = CType(BlInsNames(SkatSymbID.ToString), BlInsDefItem)
            End Function

            ''' <summary>
            ''' Scans the items in insertion order and returns the first match. If the cache is
            ''' Nothing, the For Each throws, the error is reported, and the result is Nothing.
            ''' </summary>
            Friend Shared Function findSymbItem(ByRef AcadDoc As Document, ByRef TrAct As Transaction, ByRef BlRef As BlockReference) As BlInsDefItem
                findSymbItem = Nothing
                Try
                    Dim TmpBlName As String = getBlockName(TrAct, BlRef, False).ToUpper

                    For Each TmpSymbItem As BlInsDefItem In BlInsNames
                        ' A filter containing * or ? is matched with Like. Otherwise the name must
                        ' equal the filter or its _SW variant.
                        If TmpSymbItem.DwgBlockNameFilter.IndexOfAny({"*"c, "?"c}) >= 0 Then
                            'nach Filter suchen
                            If TmpBlName Like TmpSymbItem.DwgBlockNameFilter.ToUpper Then findSymbItem = TmpSymbItem
                        Else
                            'nach einem Blocknamen suchen
                            If TmpBlName = TmpSymbItem.DwgBlockNameFilter.ToUpper OrElse
                                TmpBlName = TmpSymbItem.DwgBlockNameFilter.ToUpper & "_SW" Then
                                findSymbItem = TmpSymbItem
                            ElseIf TmpSymbItem.DwgBlockName_ZoneEndExists AndAlso (
                                   TmpBlName.Replace("_ZONEEND", "") = TmpSymbItem.DwgBlockNameFilter.ToUpper OrElse
                                   TmpBlName.Replace("_ZONEEND", "") = TmpSymbItem.DwgBlockNameFilter.ToUpper & "_SW") Then
                                findSymbItem = TmpSymbItem
                            End If
                        End If
                        If findSymbItem IsNot Nothing Then Exit For
                    Next
                Catch ex As Exception
                    MessageAdd("Unbekannter Fehler beim evaluieren der Speicheroptionen (BlockHandle: &h" & Hex(BlRef.Handle.Value) & ")", "TORTERIO.HMap.HMapVerkDB.HMapSkatInt.findSymbItem", ex, MsgTypes.Err)
                End Try
            End Function

            Friend Shared Function findSymbItem(ByRef AcadDoc As Document, ByRef TrAct As Transaction,
                                                ByRef HMapBodenmarkID As Integer) As BlInsDefItem
                findSymbItem = Nothing
                Try
                    For Each TmpSymbItem As BlInsDefItem In BlInsNames
                        ' Treats the filter as a list of IDs separated by "," or ";" and compares
                        ' whole entries. Filter "12;15" matches ID 15, while ID 1 does not match
                        ' inside "12".
                        If ("," & TmpSymbItem.DwgBlockNameFilter.Replace(";", ",") & ",").Contains("," & HMapBodenmarkID.ToString & ",") Then
                            findSymbItem = TmpSymbItem
                            Exit For
                        End If
                    Next
                Catch ex As Exception
                    MessageAdd("Unbekannter Fehler beim evaluieren der Speicheroptionen (HMapBodenmarkierungID: " & HMapBodenmarkID.ToString & ")", "TORTERIO.HMap.HMapVerkDB.HMapSkatInt.findSymbItem", ex, MsgTypes.Err)
                End Try
            End Function


            ''' <summary>
            ''' Clears the search lists together with the items, because the lists are built from
            ''' the items' constructors.
            ''' </summary>
            Friend Shared Sub clear()
                BlSearchNames.clear()
                If BlInsNames IsNot Nothing Then
                    BlInsNames.Clear()
                    BlInsNames = Nothing
                End If
            End Sub

        End Class

        ''' <summary>
        ''' Values 0 to 3 match the SkatObjType codes handled in BlInsDefItem's constructor and
        ''' getScale.
        ''' </summary>
        Friend Enum SkatIntType
            All = -1
            Bfst = 0
            Betr = 1
            Vz = 2
            BMPoint = 3
            BMLine = 4
            BMArea = 5
            unknown = 99
        End Enum

    End Class

End Class
