Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcConn
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports Frames = TORTERIO.HMap.HMapVerkDB.HMapSkatInt.BlNames.BlInsDefItem

''' <summary>
''' Jobs 9 and 10: background and group frames, in a drawing made through the AutoCAD stand-in. The
''' sign block is a line from (-1,-1) to (1,1) with TXT1 and TXT2 right of it; the frame blocks are unit
''' squares around their base point. Signs stand rotated by 30 degrees; the drawing scale is 1000.
''' </summary>
Public Class FrameTests

    ''' <summary>
    ''' Each test gets a fresh drawing, because xUnit builds a new instance of the class for every
    ''' test. The fields open one transaction and take the block table and model space for writing,
    ''' in declaration order, so the constructor can already use them to define five blocks and
    ''' place one sign. Each test then calls the frame functions on a sign and rebuilds the expected
    ''' frame placement in AssertPlaced from a local centre and size around that sign. Every test
    ''' ends by checking that the sign itself was not moved.
    ''' </summary>
    Private ReadOnly Doc As New Document(New Database)
    Private ReadOnly Tr As Transaction = Doc.Database.TransactionManager.StartTransaction
    Private ReadOnly Bt As BlockTable = CType(Tr.GetObject(Doc.Database.BlockTableId, OpenMode.ForWrite), BlockTable)
    Private ReadOnly ModSp As BlockTableRecord = CType(Tr.GetObject(Bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)
    ''' <summary>
    ''' Assigned once in the constructor; AssertUnchanged checks it against (100,50,0) and scale 2
    ''' in the first four tests.
    ''' </summary>
    Private ReadOnly Sign As BlockReference

    Public Sub New()
        DefineBlock("VZ_274", 1, Att("TXT1", 1.2, 0.5, 0.25), Att("TXT2", 1.2, -0.5, 0.25))
        ' The frame blocks use Half 0.5, so their extents are one unit square, and a frame's scale
        ' factors equal the width and height it covers.
        DefineBlock("VT_VZ_VZ00_BACKGROUND", 0.5, Att("VZHANDLE", -0.45, -0.45, 0.05))
        ' This block has no VZHANDLE attribute, so it is the case for the failure test.
        DefineBlock("VT_VZ_VZ00_BACKGROUND_SW", 0.5)
        DefineBlock("VT_VZ_VZ00_GROUP", 0.5, Att("GROUP", -0.45, -0.45, 0.05))
        DefineBlock("VT_VZ_VZ00_GROUP_ZONEEND", 0.5)
        ' Every test measures against this sign; its scale 2 is the SignScale passed to
        ' AssertPlaced.
        Sign = PlaceSign(New Point3d(100, 50, 0), New Scale3d(2, 2, 2))
    End Sub

    Private Sub DefineBlock(ByVal Name As String, ByVal Half As Double, ParamArray AttDefs() As AttributeDefinition)
        Dim Btr As New BlockTableRecord With {.Name = Name}
        ' The record is added to the block table before its entities are appended.
        Bt.Add(Btr)
        ' The diagonal line gives the block square extents from (-Half,-Half) to (Half,Half)
        ' without drawing a box.
        Btr.AppendEntity(New Line(New Point3d(-Half, -Half, 0), New Point3d(Half, Half, 0)))
        For Each AttDef As AttributeDefinition In AttDefs
            Btr.AppendEntity(AttDef)
        Next
    End Sub

    Private Shared Function Att(ByVal Tag As String, ByVal X As Double, ByVal Y As Double, ByVal Height As Double) As AttributeDefinition
        Return New AttributeDefinition With {.Tag = Tag, .Position = New Point3d(X, Y, 0), .Height = Height}
    End Function

    Private Function PlaceSign(ByVal Position As Point3d, ByVal Scale As Scale3d) As BlockReference
        ' The rotation π/6 is the 30 degrees that AssertUnchanged expects for every sign placed
        ' here.
        Dim Id As ObjectId = BlockRefInsert(Tr, Doc, ModSp, "VZ_274", Position, ObjectId.Null, Scale, Math.PI / 6, True, MsgTypes.Err)
        PlaceSign = CType(Tr.GetObject(Id, OpenMode.ForRead), BlockReference)
        ' Only TXT1 is given a value, so the three characters of "ABC" set the right text edge
        ' used in the first test.
        BlockRefSetAttValue(Tr, PlaceSign.AttributeCollection, "TXT1", "ABC", False, False)
    End Function

    ''' <summary>
    ''' The frame stands at LocalCenter and LocalScale of the sign's block, placed by the sign's
    ''' position and rotation at the uniform scale SignScale.
    ''' </summary>
    Private Shared Sub AssertPlaced(ByVal Frame As BlockReference, ByVal Around As BlockReference, ByVal SignScale As Double,
                                    ByVal LocalCenter As Point3d, ByVal LocalScale As Scale3d)
        ' Local point, then sign scale, rotation and position. For (0.1,0.025) at scale 2 and 30°:
        ' (0.2,0.05) turns to about (0.148,0.143) and lands at about (100.148,50.143).
        Dim Expected As Point3d = LocalCenter.TransformBy(Matrix3d.Compose(Around.Position, Around.Rotation, New Scale3d(SignScale, SignScale, SignScale)))
        Assert.Equal(Expected.X, Frame.Position.X, 6)
        Assert.Equal(Expected.Y, Frame.Position.Y, 6)
        ' A frame must take the sign's rotation, not just cover it axis-aligned.
        Assert.Equal(Around.Rotation, Frame.Rotation, 6)
        ' Frame size is the local size times the sign's scale; Z is not checked.
        Assert.Equal(LocalScale.X * SignScale, Frame.ScaleFactors.X, 6)
        Assert.Equal(LocalScale.Y * SignScale, Frame.ScaleFactors.Y, 6)
    End Sub

    Private Shared Sub AssertUnchanged(ByVal Sign As BlockReference, ByVal Position As Point3d, ByVal Scale As Scale3d)
        Assert.Equal(Position.X, Sign.Position.X, 6)
        Assert.Equal(Position.Y, Sign.Position.Y, 6)
        Assert.Equal(Math.PI / 6, Sign.Rotation, 6)
        Assert.True(Sign.ScaleFactors.IsEqualTo(Scale))
    End Sub

    Private Function TopOfDrawOrder() As ObjectId
        ' The test treats the last entity enumerated from model space as the one on top.
        Return ModSp.Cast(Of ObjectId).Last
    End Function

    <Fact>
    Public Sub Background_CoversSignAndTexts_HoldsSignHandle_SignOnTop()
        Dim Frame As BlockReference = Frames.drawExtentsBlRef(Doc, Tr, ModSp, Sign, "VT_VZ_VZ00_BACKGROUND", ObjectId.Null, False)

        ' The block (-1,-1)-(1,1) and TXT1 at (1.2, 0.5), 0.25 high, give (-1,-1)-(1.2,1), raised by
        ' 0.1 x the text height, with the margin 0.05.
        AssertPlaced(Frame, Sign, 2, New Point3d(0.1, 0.025, 0), New Scale3d(2.25, 2.05, 1) * 1.01)
        ' VB's Hex gives the handle in hexadecimal without a prefix.
        Assert.Equal(Hex(Sign.Handle.Value), BlockRefGetAttValue(Tr, Frame.AttributeCollection, "VZHANDLE"))
        ' The sign must end up above its new background frame.
        Assert.Equal(Sign.ObjectId, TopOfDrawOrder)
        AssertUnchanged(Sign, New Point3d(100, 50, 0), New Scale3d(2, 2, 2))

        ' Out to the right edge of the attributes: "ABC", 3 x 0.25 wide from 1.2, ends at 1.95.
        Frame = Frames.drawExtentsBlRef(Doc, Tr, ModSp, Sign, "VT_VZ_VZ00_BACKGROUND", ObjectId.Null, True)
        ' Width from -1 to 1.95 is 2.95, plus the 0.05 margin gives 3.0; the centre is (-1+1.95)/2
        ' = 0.475. This second frame is drawn beside the first.
        AssertPlaced(Frame, Sign, 2, New Point3d(0.475, 0.025, 0), New Scale3d(3.0, 2.05, 1) * 1.01)
    End Sub

    <Fact>
    Public Sub Background_WithoutNameOrVzHandle_LeavesNoFrame_AndReports()
        ' Counting model space proves that failed calls leave no entity behind.
        Dim Count As Integer = ModSp.Cast(Of ObjectId).Count
        Dim Output As New IO.StringWriter, Before As IO.TextWriter = Console.Out
        ' Console output is captured to read the report; the Finally restores it even when an
        ' assertion throws.
        Console.SetOut(Output)
        Try
            ' An empty block name yields Nothing.
            Assert.Null(Frames.drawExtentsBlRef(Doc, Tr, ModSp, Sign, "", ObjectId.Null, False))
            ' A frame block without the VZHANDLE attribute also yields Nothing, and it writes the
            ' report checked below.
            Assert.Null(Frames.drawExtentsBlRef(Doc, Tr, ModSp, Sign, "VT_VZ_VZ00_BACKGROUND_SW", ObjectId.Null, False))
        Finally
            Console.SetOut(Before)
        End Try

        Assert.Equal(Count, ModSp.Cast(Of ObjectId).Count)
        Assert.Contains("Fehler bei Hintergrundblock-Attribut setzen für VZ-Handle: &h" & Hex(Sign.Handle.Value), Output.ToString)
        AssertUnchanged(Sign, New Point3d(100, 50, 0), New Scale3d(2, 2, 2))
    End Sub

    <Fact>
    Public Sub Group_NewFrameAroundSign_WithGroupIdAndZoneEnd()
        Dim ZoneEnd As BlockReference = Nothing
        ' ZoneEnd is passed as Nothing and is expected to come back as the new zone-end block, as
        ' the next lines check.
        Dim Group As BlockReference = Frames.drawGroupBlRef(Doc, Tr, ModSp, "VT_VZ_VZ00_GROUP", Sign, Nothing, ZoneEnd, 7, True)

        ' The group frame is 2 by 2 around the block origin, so TXT1's text reaching x = 1.95 is
        ' not covered, unlike the background frame.
        AssertPlaced(Group, Sign, 2, Point3d.Origin, New Scale3d(2, 2, 1) * 1.01)
        Assert.Equal("7", BlockRefGetAttValue(Tr, Group.AttributeCollection, "GROUP"))
        Assert.Equal("VT_VZ_VZ00_GROUP_ZONEEND", getBlockName(Tr, ZoneEnd, False))
        AssertPlaced(ZoneEnd, Sign, 2, Point3d.Origin, New Scale3d(2, 2, 1) * 1.01)
        ' The zone end must be drawn above everything else.
        Assert.Equal(ZoneEnd.ObjectId, TopOfDrawOrder)
        AssertUnchanged(Sign, New Point3d(100, 50, 0), New Scale3d(2, 2, 2))
    End Sub

    <Fact>
    Public Sub Group_ExistingFrameGrowsToCoverASecondSign_ZoneEndMoves()
        Dim ZoneEnd As BlockReference = Nothing
        Dim Group As BlockReference = Frames.drawGroupBlRef(Doc, Tr, ModSp, "VT_VZ_VZ00_GROUP", Sign, Nothing, ZoneEnd, 7, True)
        ' (3,0) in the first sign's block units becomes 6 drawing units along its 30° direction,
        ' so both signs lie on one rotated axis.
        Dim Sign2Position As Point3d = New Point3d(3, 0, 0).TransformBy(Sign.BlockTransform)
        Dim Sign2 As BlockReference = PlaceSign(Sign2Position, New Scale3d(2, 2, 2))

        ' Passing the existing group and -1 grows that frame; the group number 7 stays, as checked
        ' below.
        Dim Grown As BlockReference = Frames.drawGroupBlRef(Doc, Tr, ModSp, "VT_VZ_VZ00_GROUP", Sign2, Group, ZoneEnd, -1, True)

        ' Seen from the second sign, the old frame spans (-4.01,-1.01)-(-1.99,1.01) and the sign
        ' (-1,-1)-(1,1); the margin is 0.1.
        Assert.Same(Group, Grown)
        ' The union runs from -4.01 to 1, which is 5.01 wide plus 0.1 margin = 5.11, centred at
        ' (-4.01+1)/2 = -1.505. Its height is 2.02 + 0.1 = 2.12.
        AssertPlaced(Grown, Sign2, 2, New Point3d(-1.505, 0, 0), New Scale3d(5.11, 2.12, 1) * 1.01)
        Assert.Equal("7", BlockRefGetAttValue(Tr, Grown.AttributeCollection, "GROUP"))
        ' The zone end follows the grown frame to the same placement.
        AssertPlaced(ZoneEnd, Sign2, 2, New Point3d(-1.505, 0, 0), New Scale3d(5.11, 2.12, 1) * 1.01)
        AssertUnchanged(Sign2, Sign2Position, New Scale3d(2, 2, 2))
    End Sub

    <Fact>
    Public Sub Group_UnevenSign_IsMeasuredAtItsYScale_AndKeepsItsOwnScale()
        ' X scale 4 and Y scale 2 make the sign twice as wide as it is high.
        Dim Wide As BlockReference = PlaceSign(New Point3d(10, 10, 0), New Scale3d(4, 2, 2))

        ' Called without group number or zone end, leaving those arguments at their defaults.
        Dim Group As BlockReference = Frames.drawGroupBlRef(Doc, Tr, ModSp, "VT_VZ_VZ00_GROUP", Wide, Nothing, Nothing)

        ' SignScale 2 is the sign's Y scale, so the frame is 4.04 wide even though the sign block
        ' spans 8 units in X.
        AssertPlaced(Group, Wide, 2, Point3d.Origin, New Scale3d(2, 2, 1) * 1.01)
        AssertUnchanged(Wide, New Point3d(10, 10, 0), New Scale3d(4, 2, 2))
    End Sub

End Class
