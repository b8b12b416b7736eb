' Small working replacement of the maker's TORTERIOAcadConn library, which can't be had here: only the
' members that HMapVerkDB calls, written from its callers, working on the AutoCAD stand-in beside this
' file.

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.TORTERIOTools.TORTERIOString

Namespace TORTERIO.TORTERIOAcadConn

    Public Module TORTERIOAcConn

        Public Function getObjectByObjectID(ByRef TrAct As Transaction, ByVal ObjId As ObjectId, ByVal Mode As OpenMode) As DBObject
            Return TrAct.GetObject(ObjId, Mode)
        End Function

        Public Function getBlockName(ByRef TrAct As Transaction, ByRef BlRef As BlockReference, ByVal SendErrMsg As Boolean) As String
            Return CType(TrAct.GetObject(BlRef.BlockTableRecord, OpenMode.ForRead), BlockTableRecord).Name
        End Function

        ''' <summary>
        ''' The block's symbol file &lt;BlockName&gt;.dwg in the first search path that holds it, else the name itself.
        ''' </summary>
        Public Function BlockNameToFullName(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByVal BlockName As String,
                                            ByVal SearchPaths() As String, ByVal SendErrMsg As Boolean) As String
            For Each SearchPath As String In SearchPaths
                If IO.File.Exists(SearchPath & "\" & BlockName & ".dwg") Then Return SearchPath & "\" & BlockName & ".dwg"
            Next
            Return BlockName
        End Function

        ''' <summary>
        ''' A reference of the block named by the file name's base (any case) in the model space, with
        ''' attribute references from the block's attribute definitions when AddAttributes is set.
        ''' ObjectId.Null when the drawing has no such block.
        ''' </summary>
        Public Function BlockRefInsert(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByRef ModSp As BlockTableRecord,
                                       ByVal BlockFullName As String, ByVal Position As Point3d, ByVal LayerId As ObjectId,
                                       ByVal Scale As Scale3d, ByVal Rotation As Double, ByVal AddAttributes As Boolean,
                                       ByVal MsgType As MsgTypes) As ObjectId
            Dim BlName As String = TORTERIO_StringPart(TORTERIO_StringPart(BlockFullName, -1, "\"), -1, "/")
            If BlName.ToUpper.EndsWith(".DWG") Then BlName = Left(BlName, BlName.Length - 4)
            Dim Bt As BlockTable = CType(TrAct.GetObject(AcadDoc.Database.BlockTableId, OpenMode.ForRead), BlockTable)
            If Not Bt.Has(BlName) Then
                MessageAdd("Block '" & BlName & "' in der Zeichnung nicht vorhanden", "TORTERIO.TORTERIOAcadConn.BlockRefInsert", Nothing, MsgType)
                Return ObjectId.Null
            End If

            Dim BlRef As New BlockReference(Position, Bt(BlName)) With {.LayerId = LayerId, .ScaleFactors = Scale, .Rotation = Rotation}
            ModSp.AppendEntity(BlRef)
            TrAct.AddNewlyCreatedDBObject(BlRef, True)
            If AddAttributes Then
                For Each EntId As ObjectId In CType(TrAct.GetObject(BlRef.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
                    Dim AttDef As AttributeDefinition = TryCast(TrAct.GetObject(EntId, OpenMode.ForRead), AttributeDefinition)
                    If AttDef IsNot Nothing Then
                        Dim AttRef As New AttributeReference With {.LayerId = LayerId}
                        AttRef.SetAttributeFromBlock(AttDef, BlRef.BlockTransform)
                        BlRef.AttributeCollection.AppendAttribute(AttRef)
                        TrAct.AddNewlyCreatedDBObject(AttRef, True)
                    End If
                Next
            End If
            Return BlRef.ObjectId
        End Function

        ''' <summary>
        ''' False where no attribute has that tag. The two flags are taken as the callers pass them;
        ''' this replacement has no use for them.
        ''' </summary>
        Public Function BlockRefSetAttValue(ByRef TrAct As Transaction, ByVal AttColl As AttributeCollection, ByVal Tag As String,
                                            ByVal Value As String, ByVal SendErrMsg As Boolean, ByVal Flag As Boolean) As Boolean
            Dim AttRef As AttributeReference = findAttRef(TrAct, AttColl, Tag, OpenMode.ForWrite)
            If AttRef Is Nothing Then Return False
            AttRef.TextString = Value
            Return True
        End Function

        Public Function BlockRefGetAttValue(ByRef TrAct As Transaction, ByVal AttColl As AttributeCollection, ByVal Tag As String) As String
            Dim AttRef As AttributeReference = findAttRef(TrAct, AttColl, Tag, OpenMode.ForRead)
            Return If(AttRef Is Nothing, "", AttRef.TextString)
        End Function

        Private Function findAttRef(ByRef TrAct As Transaction, ByVal AttColl As AttributeCollection, ByVal Tag As String, ByVal Mode As OpenMode) As AttributeReference
            For Each AttId As ObjectId In AttColl
                Dim AttRef As AttributeReference = CType(TrAct.GetObject(AttId, Mode), AttributeReference)
                If AttRef.Tag.ToUpper = Tag.ToUpper Then Return AttRef
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Moves the object to the top, or to the bottom, of its owner's draw order.
        ''' </summary>
        Public Sub setObjectDrawOrder(ByRef AcadDoc As Document, ByVal ObjId As ObjectId, ByVal MoveToBottom As Boolean,
                                      ByVal MoveToTop As Boolean, ByVal SendErrMsg As Boolean)
            Dim Owner As BlockTableRecord = CType(ObjId.GetObject(OpenMode.ForRead).OwnerId.GetObject(OpenMode.ForWrite), BlockTableRecord)
            If MoveToTop OrElse MoveToBottom Then Owner.Entities.Remove(ObjId)
            If MoveToTop Then
                Owner.Entities.Add(ObjId)
            ElseIf MoveToBottom Then
                Owner.Entities.Insert(0, ObjId)
            End If
        End Sub

    End Module

    Public Module TORTERIOAcTools

        ''' <summary>
        ''' The world extents of a block reference: its block's lines through its transform, plus its
        ''' attribute texts, each a box from its position, characters x height wide and height high.
        ''' </summary>
        Public Function getAcadOrigExtents3D(ByVal BlRef As BlockReference) As Extents3d
            Dim Pts As New List(Of Point3d)
            Dim Mtx As Matrix3d = BlRef.BlockTransform
            For Each EntId As ObjectId In CType(BlRef.BlockTableRecord.GetObject(OpenMode.ForRead), BlockTableRecord)
                Dim TmpLine As Line = TryCast(EntId.GetObject(OpenMode.ForRead), Line)
                If TmpLine IsNot Nothing Then
                    Pts.Add(TmpLine.StartPoint.TransformBy(Mtx))
                    Pts.Add(TmpLine.EndPoint.TransformBy(Mtx))
                End If
            Next
            For Each AttId As ObjectId In BlRef.AttributeCollection
                Dim AttRef As AttributeReference = CType(AttId.GetObject(OpenMode.ForRead), AttributeReference)
                If AttRef.TextString.Length > 0 Then
                    Dim Width As Double = AttRef.TextString.Length * AttRef.Height
                    Dim C As Double = Math.Cos(AttRef.Rotation), S As Double = Math.Sin(AttRef.Rotation)
                    For Each Corner As Double() In {New Double() {0, 0}, New Double() {Width, 0}, New Double() {0, AttRef.Height}, New Double() {Width, AttRef.Height}}
                        Pts.Add(New Point3d(AttRef.Position.X + C * Corner(0) - S * Corner(1), AttRef.Position.Y + S * Corner(0) + C * Corner(1), AttRef.Position.Z))
                    Next
                End If
            Next

            If Pts.Count = 0 Then Return New Extents3d
            getAcadOrigExtents3D = New Extents3d(Pts(0), Pts(0))
            For Each Pt As Point3d In Pts
                getAcadOrigExtents3D.AddPoint(Pt)
            Next
        End Function

        Public Function getTextPositionPoint(ByVal AttRef As AttributeReference) As Point3d
            Return AttRef.Position
        End Function

        Public Function running32BIT(ByVal SendErrMsg As Boolean) As Boolean
            Return IntPtr.Size = 4
        End Function

    End Module

End Namespace
