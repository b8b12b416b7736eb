' Plain stand-in of the AutoCAD .NET API (the host program), not AutoCAD itself: the types and members
' that HMapVerkDB and the replacements beside this file call, plus the little that a host needs to
' make a drawing: a database with a model space and named block definitions of lines and attribute
' definitions. A block reference's transform is translation x rotation about Z x scale. There is no
' undo: a transaction that is not committed keeps its changes.

Imports Autodesk.AutoCAD.Geometry

Namespace Autodesk.AutoCAD.Geometry

    Public Structure Point3d
        Public ReadOnly X As Double, Y As Double, Z As Double

        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub

        Public Shared ReadOnly Property Origin As Point3d
            Get
                Return New Point3d(0, 0, 0)
            End Get
        End Property

        Public Function TransformBy(ByVal Mtx As Matrix3d) As Point3d
            Return New Point3d(Mtx(0, 0) * X + Mtx(0, 1) * Y + Mtx(0, 2) * Z + Mtx(0, 3),
                               Mtx(1, 0) * X + Mtx(1, 1) * Y + Mtx(1, 2) * Z + Mtx(1, 3),
                               Mtx(2, 0) * X + Mtx(2, 1) * Y + Mtx(2, 2) * Z + Mtx(2, 3))
        End Function
    End Structure

    Public Structure Vector3d
        Public ReadOnly X As Double, Y As Double, Z As Double

        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub

        Public ReadOnly Property Length As Double
            Get
                Return Math.Sqrt(X * X + Y * Y + Z * Z)
            End Get
        End Property

        Public Function TransformBy(ByVal Mtx As Matrix3d) As Vector3d
            Dim Moved As Point3d = New Point3d(X, Y, Z).TransformBy(Mtx)
            Return New Vector3d(Moved.X - Mtx(0, 3), Moved.Y - Mtx(1, 3), Moved.Z - Mtx(2, 3))
        End Function
    End Structure

    Public Structure Scale3d
        Public ReadOnly X As Double, Y As Double, Z As Double

        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub

        Public Shared Operator *(ByVal Scale As Scale3d, ByVal Factor As Double) As Scale3d
            Return New Scale3d(Scale.X * Factor, Scale.Y * Factor, Scale.Z * Factor)
        End Operator

        Public Function IsEqualTo(ByVal Other As Scale3d) As Boolean
            Return Math.Abs(X - Other.X) < 0.000000001 AndAlso Math.Abs(Y - Other.Y) < 0.000000001 AndAlso Math.Abs(Z - Other.Z) < 0.000000001
        End Function
    End Structure

    ''' <summary>
    ''' A 4 x 4 matrix of an affine transform; column 3 holds the translation.
    ''' </summary>
    Public Structure Matrix3d
        Private ReadOnly E(,) As Double

        Private Sub New(ByVal Elements(,) As Double)
            E = Elements
        End Sub

        Default Public ReadOnly Property Item(ByVal Row As Integer, ByVal Column As Integer) As Double
            Get
                Return E(Row, Column)
            End Get
        End Property

        ''' <summary>
        ''' Translation to Position x rotation about Z by Rotation x scaling by Scale.
        ''' </summary>
        Public Shared Function Compose(ByVal Position As Point3d, ByVal Rotation As Double, ByVal Scale As Scale3d) As Matrix3d
            Dim C As Double = Math.Cos(Rotation), S As Double = Math.Sin(Rotation)
            Return New Matrix3d(New Double(,) {{C * Scale.X, -S * Scale.Y, 0, Position.X},
                                               {S * Scale.X, C * Scale.Y, 0, Position.Y},
                                               {0, 0, Scale.Z, Position.Z},
                                               {0, 0, 0, 1}})
        End Function

        Public Shared Operator *(ByVal A As Matrix3d, ByVal B As Matrix3d) As Matrix3d
            Dim R(3, 3) As Double
            For i As Integer = 0 To 3
                For j As Integer = 0 To 3
                    For k As Integer = 0 To 3
                        R(i, j) += A(i, k) * B(k, j)
                    Next
                Next
            Next
            Return New Matrix3d(R)
        End Operator

        Public Function Inverse() As Matrix3d
            Dim a = E(0, 0), b = E(0, 1), c = E(0, 2), d = E(1, 0), f = E(1, 1), g = E(1, 2), h = E(2, 0), k = E(2, 1), m = E(2, 2)
            Dim Det As Double = a * (f * m - g * k) - b * (d * m - g * h) + c * (d * k - f * h)
            Dim R(,) As Double = {{(f * m - g * k) / Det, (c * k - b * m) / Det, (b * g - c * f) / Det, 0},
                                  {(g * h - d * m) / Det, (a * m - c * h) / Det, (c * d - a * g) / Det, 0},
                                  {(d * k - f * h) / Det, (b * h - a * k) / Det, (a * f - b * d) / Det, 0},
                                  {0, 0, 0, 1}}
            For i As Integer = 0 To 2
                R(i, 3) = -(R(i, 0) * E(0, 3) + R(i, 1) * E(1, 3) + R(i, 2) * E(2, 3))
            Next
            Return New Matrix3d(R)
        End Function
    End Structure

    Public Structure Extents3d
        Private pMinPoint As Point3d, pMaxPoint As Point3d

        Public Sub New(ByVal MinPoint As Point3d, ByVal MaxPoint As Point3d)
            pMinPoint = MinPoint : pMaxPoint = MaxPoint
        End Sub

        Public ReadOnly Property MinPoint As Point3d
            Get
                Return pMinPoint
            End Get
        End Property

        Public ReadOnly Property MaxPoint As Point3d
            Get
                Return pMaxPoint
            End Get
        End Property

        Public Sub AddPoint(ByVal Pt As Point3d)
            pMinPoint = New Point3d(Math.Min(pMinPoint.X, Pt.X), Math.Min(pMinPoint.Y, Pt.Y), Math.Min(pMinPoint.Z, Pt.Z))
            pMaxPoint = New Point3d(Math.Max(pMaxPoint.X, Pt.X), Math.Max(pMaxPoint.Y, Pt.Y), Math.Max(pMaxPoint.Z, Pt.Z))
        End Sub
    End Structure

End Namespace

Namespace Autodesk.AutoCAD.DatabaseServices

    Public Enum OpenMode
        ForRead = 0
        ForWrite = 1
    End Enum

    Public Structure Handle
        Public ReadOnly Value As Long

        Friend Sub New(ByVal Value As Long)
            Me.Value = Value
        End Sub
    End Structure

    Public Structure ObjectId
        Private ReadOnly Obj As DBObject

        Friend Sub New(ByVal Obj As DBObject)
            Me.Obj = Obj
        End Sub

        Public Shared ReadOnly Property Null As ObjectId
            Get
                Return New ObjectId
            End Get
        End Property

        Public ReadOnly Property IsValid As Boolean
            Get
                Return Obj IsNot Nothing
            End Get
        End Property

        Public Function GetObject(ByVal Mode As OpenMode) As DBObject
            If Obj Is Nothing Then Throw New InvalidOperationException("eNullObjectId")
            If Mode = OpenMode.ForWrite Then Obj.pIsWriteEnabled = True
            Return Obj
        End Function
    End Structure

    Public Class DBObject
        Implements IDisposable

        Friend Database As Database = Nothing
        Friend pIsWriteEnabled As Boolean = True ' a new object is open for write

        Public Property ObjectId As ObjectId
        Public Property OwnerId As ObjectId
        Public Property Handle As Handle
        Public Property IsErased As Boolean = False

        Public ReadOnly Property IsWriteEnabled As Boolean
            Get
                Return pIsWriteEnabled
            End Get
        End Property

        ''' <summary>
        ''' An erased entity leaves its owner's list.
        ''' </summary>
        Public Sub [Erase]()
            ' This erases without checking that the object is open for write, whereas AutoCAD
            ' throws eNotOpenForWrite for an object opened for read.
            IsErased = True
            If OwnerId.IsValid Then
                Dim Owner As BlockTableRecord = TryCast(OwnerId.GetObject(OpenMode.ForWrite), BlockTableRecord)
                If Owner IsNot Nothing Then Owner.Entities.Remove(ObjectId)
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class Entity
        Inherits DBObject

        Public Property LayerId As ObjectId
    End Class

    Public Class Line
        Inherits Entity

        Public Property StartPoint As Point3d
        Public Property EndPoint As Point3d

        Public Sub New(ByVal StartPoint As Point3d, ByVal EndPoint As Point3d)
            Me.StartPoint = StartPoint
            Me.EndPoint = EndPoint
        End Sub
    End Class

    Public Class AttributeDefinition
        Inherits Entity

        Public Property Position As Point3d
        Public Property Tag As String = ""
        Public Property TextString As String = ""
        Public Property Height As Double = 1
        Public Property Rotation As Double = 0
    End Class

    Public Class AttributeReference
        Inherits AttributeDefinition

        ''' <summary>
        ''' Tag, default text, height and rotation of the definition, placed by the block reference's transform.
        ''' </summary>
        Public Sub SetAttributeFromBlock(ByVal AttDef As AttributeDefinition, ByVal BlockTransform As Matrix3d)
            Tag = AttDef.Tag
            TextString = AttDef.TextString
            Position = AttDef.Position
            Height = AttDef.Height
            Rotation = AttDef.Rotation
            TransformBy(BlockTransform)
        End Sub

        Public Sub TransformBy(ByVal Mtx As Matrix3d)
            Dim Dir As Vector3d = New Vector3d(Math.Cos(Rotation), Math.Sin(Rotation), 0).TransformBy(Mtx)
            Height *= New Vector3d(-Math.Sin(Rotation), Math.Cos(Rotation), 0).TransformBy(Mtx).Length
            Rotation = Math.Atan2(Dir.Y, Dir.X)
            Position = Position.TransformBy(Mtx)
        End Sub
    End Class

    Public Class AttributeCollection
        Implements IEnumerable

        Private ReadOnly Owner As BlockReference
        Private ReadOnly Ids As New List(Of ObjectId)

        Friend Sub New(ByVal Owner As BlockReference)
            Me.Owner = Owner
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Ids.Count
            End Get
        End Property

        Public Function AppendAttribute(ByVal AttRef As AttributeReference) As ObjectId
            Owner.Database.AddObject(AttRef)
            AttRef.OwnerId = Owner.ObjectId
            Ids.Add(AttRef.ObjectId)
            Return AttRef.ObjectId
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Ids.GetEnumerator
        End Function
    End Class

    Public Class BlockReference
        Inherits Entity

        Public Property Position As Point3d
        Public Property Rotation As Double = 0
        Public Property ScaleFactors As Scale3d = New Scale3d(1, 1, 1)
        Public ReadOnly Property BlockTableRecord As ObjectId
        Public ReadOnly Property AttributeCollection As AttributeCollection

        Public Sub New(ByVal Position As Point3d, ByVal BlockTableRecord As ObjectId)
            Me.Position = Position
            Me.BlockTableRecord = BlockTableRecord
            AttributeCollection = New AttributeCollection(Me)
        End Sub

        Public Property BlockTransform As Matrix3d
            Get
                Return Matrix3d.Compose(Position, Rotation, ScaleFactors)
            End Get
            Set(ByVal value As Matrix3d)
                TransformBy(value * BlockTransform.Inverse)
            End Set
        End Property

        ''' <summary>
        ''' Position, rotation and scale are taken back out of the transformed block transform; the
        ''' attributes move with the reference.
        ''' </summary>
        Public Sub TransformBy(ByVal Mtx As Matrix3d)
            Dim R As Matrix3d = Mtx * BlockTransform
            Rotation = Math.Atan2(R(1, 0), R(0, 0))
            ScaleFactors = New Scale3d(Math.Sqrt(R(0, 0) ^ 2 + R(1, 0) ^ 2),
                                       -Math.Sin(Rotation) * R(0, 1) + Math.Cos(Rotation) * R(1, 1), R(2, 2))
            Position = New Point3d(R(0, 3), R(1, 3), R(2, 3))
            For Each AttId As ObjectId In AttributeCollection
                CType(AttId.GetObject(OpenMode.ForWrite), AttributeReference).TransformBy(Mtx)
            Next
        End Sub
    End Class

    ''' <summary>
    ''' A block definition, or the model space. Its entities are listed in draw order, bottom first
    ''' (AutoCAD keeps that order in a table of its own).
    ''' </summary>
    Public Class BlockTableRecord
        Inherits DBObject
        Implements IEnumerable

        Public Const ModelSpace As String = "*Model_Space"
        Public Property Name As String = ""
        Friend ReadOnly Entities As New List(Of ObjectId)

        ''' <summary>
        ''' Nothing checks that this record is open for write or that the entity is not already in a
        ''' database; AutoCAD throws eNotOpenForWrite or eAlreadyInDb in those cases.
        ''' </summary>
        Public Function AppendEntity(ByVal Ent As Entity) As ObjectId
            Database.AddObject(Ent)
            Ent.OwnerId = ObjectId
            Entities.Add(Ent.ObjectId)
            Return Ent.ObjectId
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Entities.GetEnumerator
        End Function
    End Class

    ''' <summary>
    ''' The block definitions of a drawing by name, in any case.
    ''' </summary>
    Public Class BlockTable
        Inherits DBObject

        Private ReadOnly Records As New Dictionary(Of String, ObjectId)(StringComparer.OrdinalIgnoreCase)

        Public Function Has(ByVal Name As String) As Boolean
            Return Records.ContainsKey(Name)
        End Function

        Default Public ReadOnly Property Item(ByVal Name As String) As ObjectId
            Get
                ' An unknown name throws KeyNotFoundException from the dictionary here, while
                ' AutoCAD throws its own runtime exception with eKeyNotFound.
                Return Records(Name)
            End Get
        End Property

        Public Function Add(ByVal Record As BlockTableRecord) As ObjectId
            Database.AddObject(Record)
            Record.OwnerId = ObjectId
            ' A name already in the table makes the dictionary throw ArgumentException here, while
            ' AutoCAD throws eDuplicateRecordName.
            Records.Add(Record.Name, Record.ObjectId)
            Return Record.ObjectId
        End Function
    End Class

    ''' <summary>
    ''' A new drawing: a block table with the model space in it. Each object added gets its own handle.
    ''' </summary>
    Public Class Database
        Private NextHandle As Long = 1

        Public ReadOnly Property BlockTableId As ObjectId
        Public ReadOnly Property TransactionManager As New TransactionManager

        Public Sub New()
            Dim Bt As New BlockTable
            BlockTableId = AddObject(Bt)
            Bt.Add(New BlockTableRecord With {.Name = BlockTableRecord.ModelSpace})
        End Sub

        Friend Function AddObject(ByVal Obj As DBObject) As ObjectId
            Obj.Database = Me
            Obj.Handle = New Handle(NextHandle)
            NextHandle += 1
            Obj.ObjectId = New ObjectId(Obj)
            Return Obj.ObjectId
        End Function
    End Class

    Public Class TransactionManager
        Public Function StartTransaction() As Transaction
            Return New Transaction
        End Function
    End Class

    ''' <summary>
    ''' The objects that it opened or that were added through it are closed again when it ends.
    ''' </summary>
    Public Class Transaction
        Implements IDisposable

        Private ReadOnly Opened As New List(Of DBObject)

        ''' <summary>
        ''' An erased object is returned as it is here, while AutoCAD's GetObject throws eWasErased
        ''' unless it is asked to open erased objects.
        ''' </summary>
        Public Function GetObject(ByVal Id As ObjectId, ByVal Mode As OpenMode) As DBObject
            GetObject = Id.GetObject(Mode)
            Opened.Add(GetObject)
        End Function

        Public Sub AddNewlyCreatedDBObject(ByVal Obj As DBObject, ByVal Add As Boolean)
            If Add Then Opened.Add(Obj)
        End Sub

        Public Sub Commit()
            Dispose()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            For Each Obj As DBObject In Opened
                Obj.pIsWriteEnabled = False
            Next
            Opened.Clear()
        End Sub
    End Class

End Namespace

Namespace Autodesk.AutoCAD.ApplicationServices

    Public Class Document
        Public ReadOnly Property Database As Autodesk.AutoCAD.DatabaseServices.Database

        Public Sub New(ByVal Database As Autodesk.AutoCAD.DatabaseServices.Database)
            Me.Database = Database
        End Sub
    End Class

End Namespace
