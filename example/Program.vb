Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports TORTERIO.HMap.HMapVerkDB
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcConn
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports Frames = TORTERIO.HMap.HMapVerkDB.HMapSkatInt.BlNames.BlInsDefItem

''' <summary>
''' Does HMap's part: starts the library, asks for the database login, draws the background and group
''' frames around one sign in a drawing of the AutoCAD stand-in, and shuts the library down.
''' Arguments: apps path, symbol path, then the sign's text lines (TXT1, TXT2, ...).
''' </summary>
Module Program

    ''' <summary>
    ''' args(0) and args(1) are read before anything else, so fewer than two arguments end in an
    ''' IndexOutOfRangeException; every argument from args(2) on becomes one text line, so 4
    ''' arguments give the tags TXT1 and TXT2.
    ''' </summary>
    Sub Main(ByVal args() As String)
        Console.WriteLine("InititalizeValues: " & HMapVerkDBMain.InititalizeValues(args(0), args(1), 0.025))
        Console.WriteLine("Symbolpfade: " & String.Join("; ", HMapVerkDBMain.getHMapVerkehrSymbPaths()))
        Console.WriteLine("getLoginData: " & HMapVerkDBMain.getLoginData())

        ' The drawing is built in memory: a new Database already holds a block table with the
        ' model space, which the transaction opens for write below.
        Dim Doc As New Document(New Database)
        Using Tr As Transaction = Doc.Database.TransactionManager.StartTransaction
            Dim Bt As BlockTable = CType(Tr.GetObject(Doc.Database.BlockTableId, OpenMode.ForWrite), BlockTable)
            Dim ModSp As BlockTableRecord = CType(Tr.GetObject(Bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)

            Dim Sign As New BlockTableRecord With {.Name = "VZ_274"}
            ' DefineBlock adds the sign to the block table before any of its attribute definitions
            ' are appended, because appending to a record goes through the database that the
            ' record got when it was added.
            DefineBlock(Bt, Sign, 1)
            For i As Integer = 1 To args.Length - 2
                ' Text lines sit 0.4 apart going down, right of the sign's diagonal: TXT1 at (1.2,
                ' 0.2), TXT2 at (1.2, -0.2).
                Sign.AppendEntity(New AttributeDefinition With {.Tag = "TXT" & i, .Position = New Point3d(1.2, 0.6 - 0.4 * i, 0), .Height = 0.25})
            Next
            DefineBlock(Bt, New BlockTableRecord With {.Name = "VT_VZ_VZ00_BACKGROUND"}, 0.5, "VZHANDLE")
            DefineBlock(Bt, New BlockTableRecord With {.Name = "VT_VZ_VZ00_GROUP"}, 0.5, "GROUP")
            DefineBlock(Bt, New BlockTableRecord With {.Name = "VT_VZ_VZ00_GROUP_ZoneEnd"}, 0.5)

            ' Inserted at (100, 50) with scale 2 and a 30° turn, with attribute references; an
            ' unknown block name would return ObjectId.Null, and opening that throws.
            Dim SignRef As BlockReference = CType(Tr.GetObject(BlockRefInsert(Tr, Doc, ModSp, "VZ_274", New Point3d(100, 50, 0), ObjectId.Null,
                                                                              New Scale3d(2, 2, 2), Math.PI / 6, True, MsgTypes.Err), OpenMode.ForWrite), BlockReference)
            For i As Integer = 1 To args.Length - 2
                ' The values are set after insertion because the references copy the definitions'
                ' empty text; TXT1 gets args(2).
                BlockRefSetAttValue(Tr, SignRef.AttributeCollection, "TXT" & i, args(i + 1), False, False)
            Next

            PrintFrame(Tr, "Hintergrund", Frames.drawExtentsBlRef(Doc, Tr, ModSp, SignRef, "VT_VZ_VZ00_BACKGROUND", ObjectId.Null, False))
            Dim ZoneEnd As BlockReference = Nothing
            PrintFrame(Tr, "Gruppe", Frames.drawGroupBlRef(Doc, Tr, ModSp, "VT_VZ_VZ00_GROUP", SignRef, Nothing, ZoneEnd, 1, True))
            ' PrintFrame prints "keiner" when no zone end is set.
            PrintFrame(Tr, "Zonenende", ZoneEnd)
            Tr.Commit()
        End Using

        ' The library is shut down only after the Using block has ended the transaction.
        HMapVerkDBMain.myFinalize(False)
    End Sub

    ''' <summary>
    ''' A block of one line from (-Half,-Half) to (Half,Half), with an attribute for each tag.
    ''' </summary>
    Private Sub DefineBlock(ByVal Bt As BlockTable, ByVal Btr As BlockTableRecord, ByVal Half As Double, ParamArray Tags() As String)
        ' The record must be in the table before AppendEntity, which needs its database.
        Bt.Add(Btr)
        ' Half 0.5 gives a diagonal from (-0.5, -0.5) to (0.5, 0.5), a 1 x 1 block before scaling.
        Btr.AppendEntity(New Line(New Point3d(-Half, -Half, 0), New Point3d(Half, Half, 0)))
        For Each Tag As String In Tags
            ' With Half 0.5 each tag sits at (-0.45, -0.45) with height 0.05; with no tags, the
            ' block holds only the line.
            Btr.AppendEntity(New AttributeDefinition With {.Tag = Tag, .Position = New Point3d(-0.9 * Half, -0.9 * Half, 0), .Height = 0.1 * Half})
        Next
    End Sub

    Private Sub PrintFrame(ByVal Tr As Transaction, ByVal Name As String, ByVal Frame As BlockReference)
        If Frame Is Nothing Then
            Console.WriteLine(Name & ": keiner")
            Return
        End If
        ' Rotation is in radians and printed in degrees with up to three decimals, so π/6 prints
        ' as 30.
        Dim Text As String = Name & ": Position (" & Frame.Position.X.ToString("0.###") & ", " & Frame.Position.Y.ToString("0.###") &
            "), Maßstab (" & Frame.ScaleFactors.X.ToString("0.###") & ", " & Frame.ScaleFactors.Y.ToString("0.###") &
            "), Drehung " & (Frame.Rotation * 180 / Math.PI).ToString("0.###") & "°"
        ' Each attribute reference is appended as Tag=Text in the order of the collection.
        For Each AttId As ObjectId In Frame.AttributeCollection
            Dim AttRef As AttributeReference = CType(Tr.GetObject(AttId, OpenMode.ForRead), AttributeReference)
            Text &= ", " & AttRef.Tag & "=" & AttRef.TextString
        Next
        Console.WriteLine(Text)
    End Sub

End Module
