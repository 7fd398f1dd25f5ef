' Stand-in for the host's drawing database: objects, ids, transactions, tables and dictionaries.
Imports System.Collections.ObjectModel
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.Civil.ApplicationServices

Namespace Autodesk.AutoCAD.DatabaseServices
    Public Enum OpenMode
        ForRead
        ForWrite
        ForNotify
    End Enum

    Public Enum DuplicateRecordCloning
        NotApplicable
        Ignore
        Replace
        MangleName
    End Enum

    Public Structure ObjectId
        Friend ReadOnly Db As Database
        Public ReadOnly Handle As Long
        Friend Sub New(db As Database, handle As Long)
            Me.Db = db : Me.Handle = handle
        End Sub
        Public Shared ReadOnly Property Null As ObjectId
            Get
                Return New ObjectId()
            End Get
        End Property
        Public ReadOnly Property IsNull As Boolean
            Get
                Return Db Is Nothing
            End Get
        End Property
        Public ReadOnly Property ObjectClass As RXClass
            Get
                Return RXObject.GetClass(Target.GetType())
            End Get
        End Property
        ''' <summary>The object itself, for the stand-in's own use.</summary>
        Friend ReadOnly Property Target As DBObject
            Get
                If IsNull OrElse Not Db.Objects.ContainsKey(Handle) Then Throw New Exception("eNullObjectId")
                Return Db.Objects(Handle)
            End Get
        End Property
        ''' <summary>Opens the object in the database's top transaction; with none, this throws.</summary>
        Public Function GetObject(mode As OpenMode) As DBObject
            If IsNull Then Return Target ' throws eNullObjectId
            Dim stack = Db.TransactionManager.Stack
            If stack.Count = 0 Then Throw New Exception("eNoActiveTransactions")
            Return stack.Last().GetObject(Me, mode)
        End Function
        ''' <summary>
        ''' The mode is ignored and nothing is opened or tracked, so the object needs no Close or
        ''' Dispose afterwards. In AutoCAD, Open leaves the object open in that mode until it is
        ''' closed.
        ''' </summary>
        Public Function Open(mode As OpenMode) As DBObject
            Return Target
        End Function
        Public Shared Operator =(a As ObjectId, b As ObjectId) As Boolean
            Return a.Db Is b.Db AndAlso a.Handle = b.Handle
        End Operator
        Public Shared Operator <>(a As ObjectId, b As ObjectId) As Boolean
            Return Not a = b
        End Operator
        Public Overrides Function Equals(obj As Object) As Boolean
            Return TypeOf obj Is ObjectId AndAlso Me = CType(obj, ObjectId)
        End Function
        Public Overrides Function GetHashCode() As Integer
            Return Handle.GetHashCode()
        End Function
        Public Overrides Function ToString() As String
            Return Handle.ToString()
        End Function
    End Structure

    Public Class ObjectIdCollection
        Inherits Collection(Of ObjectId)
    End Class

    Public Class IdMapping
    End Class

    Public MustInherit Class DBObject
        Inherits GraphicsInterface.Drawable
        Implements IDisposable
        Public Property ObjectId As ObjectId
        Public Property OwnerId As ObjectId
        ''' <summary>Open transactions holding this object; once it was opened and all have ended, it is closed.</summary>
        Friend Holders As Integer, WasOpened As Boolean
        Friend Sub CheckOpen()
            If WasOpened AndAlso Holders = 0 Then Throw New Exception("eNotOpenForRead")
        End Sub
        Public ReadOnly Property Database As Database
            Get
                Return ObjectId.Db
            End Get
        End Property
        ''' <summary>
        ''' Does nothing in this stub, which keeps no read or write mode, whereas AutoCAD upgrades
        ''' an object opened for read to open for write.
        ''' </summary>
        Public Sub UpgradeOpen()
        End Sub
        ''' <summary>
        ''' Drops the object from the database outright, so its id stops being alive and later
        ''' opening it throws eNullObjectId. AutoCAD instead only flags the object as erased, and it
        ''' can be brought back.
        ''' </summary>
        Public Overridable Sub [Erase]()
            Database.Objects.Remove(ObjectId.Handle)
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
        ''' <summary>The drawing-file record of this object, without handle and layer.</summary>
        Friend Overridable Function Record() As String
            Return Nothing
        End Function
    End Class

    Public Class Database
        Implements IDisposable
        Friend Objects As New Dictionary(Of Long, DBObject)
        Friend NextHandle As Long = 1
        Friend CivilDoc As CivilDocument
        Friend Cs As String = ""
        Friend Ucs As Geometry.Matrix3d
        Friend View As ViewTableRecord
        Public Property Filename As String = ""
        Public ReadOnly Property TransactionManager As New TransactionManager
        Public ReadOnly Property BlockTableId As ObjectId
        Public ReadOnly Property LayerTableId As ObjectId
        Public ReadOnly Property TextStyleTableId As ObjectId
        Public ReadOnly Property LayoutDictionaryId As ObjectId
        Public ReadOnly Property NamedObjectsDictionaryId As ObjectId
        Friend ReadOnly ModelSpace As BlockTableRecord

        ''' <summary>
        ''' Builds the structural objects (negative handles, never in the file); with
        ''' buildDefaultDrawing the default layer 0, Standard style and Model layout are added too.
        ''' </summary>
        Public Sub New(buildDefaultDrawing As Boolean, noDocument As Boolean)
            ' The noDocument argument is ignored in this stub.
            TransactionManager.Db = Me
            Dim bt As New BlockTable
            BlockTableId = Add(bt, -1)
            ModelSpace = New BlockTableRecord With {.Name = BlockTableRecord.ModelSpace}
            Add(ModelSpace, -2)
            bt.Names(ModelSpace.Name) = ModelSpace.ObjectId
            LayerTableId = Add(New LayerTable, -3)
            TextStyleTableId = Add(New TextStyleTable, -4)
            NamedObjectsDictionaryId = Add(New DBDictionary, -5)
            LayoutDictionaryId = Add(New DBDictionary, -6)
            ModelSpace.DrawOrderTableId = Add(New DrawOrderTable With {.Owner = ModelSpace}, -7)
            CType(NamedObjectsDictionaryId.Target, DBDictionary).SetAt("ACAD_LAYOUT", LayoutDictionaryId.Target)
            If buildDefaultDrawing Then AcHost.DrawingFile.AddDefaults(Me)
        End Sub

        Friend Function Civil() As CivilDocument
            If CivilDoc Is Nothing Then CivilDoc = New CivilDocument(Me)
            Return CivilDoc
        End Function

        Friend Function Alive(id As ObjectId) As Boolean
            Return id.Db Is Me AndAlso Objects.ContainsKey(id.Handle)
        End Function

        ''' <summary>Gives the object an id; the innermost open transaction owns the addition.</summary>
        Friend Function Add(o As DBObject, Optional handle As Long = 0) As ObjectId
            If Not o.ObjectId.IsNull Then Return o.ObjectId
            If handle = 0 Then
                While Objects.ContainsKey(NextHandle) : NextHandle += 1 : End While
                handle = NextHandle
            End If
            If handle >= NextHandle Then NextHandle = handle + 1
            o.ObjectId = New ObjectId(Me, handle)
            Objects(handle) = o
            If TransactionManager.Stack.Count > 0 Then TransactionManager.Stack.Last().Added.Add(o)
            Return o.ObjectId
        End Function

        Public Sub ReadDwgFile(fileName As String, fileSharing As IO.FileShare, allowCPConversion As Boolean, password As String)
            AcHost.DrawingFile.Load(Me, fileName)
        End Sub

        Public Sub Save()
            AcHost.DrawingFile.Save(Me, Filename)
        End Sub

        ''' <summary>Copies entities into the owner record of the target drawing.</summary>
        Public Sub WblockCloneObjects(ids As ObjectIdCollection, ownerId As ObjectId, mapping As IdMapping, cloning As DuplicateRecordCloning, deferTranslation As Boolean)
            ' The mapping, cloning and deferTranslation arguments are ignored, so the IdMapping
            ' stays empty. Objects without a record are skipped silently, and each entity is
            ' rebuilt from its record with only layer and colour carried over. AutoCAD deep-clones
            ' the objects and fills the mapping.
            Dim owner As BlockTableRecord = ownerId.Target
            Dim target As Database = ownerId.Db
            Dim layers As LayerTable = target.LayerTableId.Target
            For Each id In ids
                Dim ent As Entity = id.Target
                Dim rec As String = ent.Record()
                If rec Is Nothing Then Continue For
                If Not layers.Has(ent.Layer) Then layers.Add(New LayerTableRecord With {.Name = ent.Layer})
                owner.AppendEntity(AcHost.DrawingFile.Parse(target, AcHost.DrawingFile.Fields(rec & "|layer=" & ent.Layer & ColorField(ent))))
            Next
        End Sub

        Friend Shared Function ColorField(ent As Entity) As String
            Return If(ent.Color.ColorIndex = 256, "", "|color=" & ent.Color.ColorIndex)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class TransactionManager
        Friend Db As Database
        ''' <summary>Open transactions, innermost last; each thread has its own.</summary>
        Private ReadOnly stacks As New Threading.ThreadLocal(Of List(Of Transaction))(Function() New List(Of Transaction))
        Friend ReadOnly Property Stack As List(Of Transaction)
            Get
                Return stacks.Value
            End Get
        End Property
        Public Function StartTransaction() As Transaction
            Dim t As New Transaction With {.Manager = Me}
            Stack.Add(t)
            Return t
        End Function
    End Class

    ''' <summary>
    ''' Committed additions fold into the enclosing transaction; a transaction disposed without
    ''' Commit takes back the objects added under it.
    ''' </summary>
    Public Class Transaction
        Implements IDisposable
        Friend Manager As TransactionManager
        Friend Added As New List(Of DBObject)
        Private ReadOnly Opened As New HashSet(Of DBObject)
        Private done As Boolean

        ''' <summary>
        ''' The mode and openErased arguments are ignored, so an object opened for read can still be
        ''' changed here, whereas AutoCAD raises eNotOpenForWrite when it is modified.
        ''' </summary>
        Public Function GetObject(id As ObjectId, mode As OpenMode, Optional openErased As Boolean = False) As DBObject
            Dim o = id.Target
            If Opened.Add(o) Then o.Holders += 1 : o.WasOpened = True
            Return o
        End Function

        ''' <summary>Hands the opened objects to the enclosing transaction, or closes them.</summary>
        Private Sub Release(parent As Transaction)
            For Each o In Opened
                If parent Is Nothing OrElse Not parent.Opened.Add(o) Then o.Holders -= 1
            Next
        End Sub

        ''' <summary>
        ''' The add flag is ignored, whereas in AutoCAD False takes the object back out of the
        ''' transaction.
        ''' </summary>
        Public Sub AddNewlyCreatedDBObject(obj As DBObject, add As Boolean)
            Manager.Db.Add(obj)
        End Sub

        Public Sub Commit()
            done = True
            Manager.Stack.Remove(Me)
            If Manager.Stack.Count > 0 Then Manager.Stack.Last().Added.AddRange(Added)
            Release(Manager.Stack.LastOrDefault())
        End Sub

        ''' <summary>
        ''' Only objects added under this transaction are taken back, and property changes and
        ''' erasures stay in place. In AutoCAD, aborting undoes every change made in the
        ''' transaction.
        ''' </summary>
        Public Sub Abort()
            If done Then Return
            done = True
            Manager.Stack.Remove(Me)
            Release(Nothing)
            For Each o In Added
                Manager.Db.Objects.Remove(o.ObjectId.Handle)
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Abort()
        End Sub
    End Class

    Public MustInherit Class SymbolTableRecord
        Inherits DBObject
        Public Property Name As String
    End Class

    Public Class LayerTableRecord
        Inherits SymbolTableRecord
        Friend Overrides Function Record() As String
            Return "LAYER|name=" & Name
        End Function
    End Class

    Public Class TextStyleTableRecord
        Inherits SymbolTableRecord
        Friend Overrides Function Record() As String
            Return "TEXTSTYLE|name=" & Name
        End Function
    End Class

    Public MustInherit Class SymbolTable
        Inherits DBObject
        Implements IEnumerable
        Friend Names As New Dictionary(Of String, ObjectId)(StringComparer.OrdinalIgnoreCase)
        Public Function Has(name As String) As Boolean
            Return Names.ContainsKey(name) AndAlso Database.Alive(Names(name))
        End Function
        Default Public ReadOnly Property Item(name As String) As ObjectId
            Get
                If Not Has(name) Then Throw New Exception("eKeyNotFound: " & name)
                Return Names(name)
            End Get
        End Property
        ''' <summary>
        ''' A record with a name already in the table replaces the old entry instead of failing,
        ''' whereas AutoCAD rejects a duplicate record name.
        ''' </summary>
        Public Function Add(rec As SymbolTableRecord) As ObjectId
            Dim id = Database.Add(rec)
            rec.OwnerId = ObjectId
            Names(rec.Name) = id
            Return id
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Names.Values.Where(AddressOf Database.Alive).GetEnumerator()
        End Function
    End Class

    Public Class BlockTable
        Inherits SymbolTable
    End Class
    Public Class LayerTable
        Inherits SymbolTable
    End Class
    Public Class TextStyleTable
        Inherits SymbolTable
    End Class

    ''' <summary>A block's entities, in draw order.</summary>
    Public Class BlockTableRecord
        Inherits SymbolTableRecord
        Implements IEnumerable
        Public Const ModelSpace As String = "*Model_Space"
        Friend Ids As New List(Of ObjectId)
        Public Property DrawOrderTableId As ObjectId
        Public Function AppendEntity(ent As Entity) As ObjectId
            Dim id = Database.Add(ent)
            ent.OwnerId = ObjectId
            Ids.Add(id)
            Return id
        End Function
        Friend Function Entities() As List(Of ObjectId)
            Ids.RemoveAll(Function(i) Not Database.Alive(i))
            Return Ids.ToList()
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Entities().GetEnumerator()
        End Function
    End Class

    Public Class DrawOrderTable
        Inherits DBObject
        Friend Owner As BlockTableRecord
        ''' <summary>
        ''' Reorders the block's own entity list, so enumerating the block follows draw order. In
        ''' AutoCAD, draw order is kept apart from the block's enumeration order.
        ''' </summary>
        Public Sub MoveToBottom(ids As ObjectIdCollection)
            Owner.Ids.RemoveAll(Function(i) ids.Contains(i))
            Owner.Ids.InsertRange(0, ids)
        End Sub
    End Class

    Public Structure DBDictionaryEntry
        Public ReadOnly Key As String, Value As ObjectId
        Public Sub New(key As String, value As ObjectId)
            Me.Key = key : Me.Value = value
        End Sub
    End Structure

    Public Class DbDictionaryEnumerator
        Implements IEnumerator, IDisposable
        Private ReadOnly items As List(Of DBDictionaryEntry)
        Private pos As Integer = -1
        Friend Sub New(items As List(Of DBDictionaryEntry))
            Me.items = items
        End Sub
        Public ReadOnly Property Current As DBDictionaryEntry
            Get
                Return items(pos)
            End Get
        End Property
        Private ReadOnly Property CurrentObject As Object Implements IEnumerator.Current
            Get
                Return Current
            End Get
        End Property
        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            pos += 1
            Return pos < items.Count
        End Function
        Public Sub Reset() Implements IEnumerator.Reset
            pos = -1
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class DBDictionary
        Inherits DBObject
        Friend Entries As New List(Of DBDictionaryEntry)
        Private Function Live() As List(Of DBDictionaryEntry)
            Entries.RemoveAll(Function(e) Not Database.Alive(e.Value))
            Return Entries.ToList()
        End Function
        ''' <summary>
        ''' Keys match case-sensitively in this stub, whereas AutoCAD dictionary keys ignore case.
        ''' </summary>
        Public Function Contains(key As String) As Boolean
            Return Live().Any(Function(e) e.Key = key)
        End Function
        Public Function GetAt(key As String) As ObjectId
            If Not Contains(key) Then Throw New Exception("eKeyNotFound: " & key)
            Return Entries.First(Function(e) e.Key = key).Value
        End Function
        Default Public ReadOnly Property Item(key As String) As ObjectId
            Get
                Return GetAt(key)
            End Get
        End Property
        Public Function SetAt(key As String, obj As DBObject) As ObjectId
            Dim id = Database.Add(obj)
            obj.OwnerId = ObjectId
            If TypeOf obj Is RasterImageDef Then CType(obj, RasterImageDef).Key = key
            Entries.RemoveAll(Function(e) e.Key = key)
            Entries.Add(New DBDictionaryEntry(key, id))
            Return id
        End Function
        Public Sub Remove(key As String)
            Entries.RemoveAll(Function(e) e.Key = key)
        End Sub
        Public Function GetEnumerator() As DbDictionaryEnumerator
            Return New DbDictionaryEnumerator(Live())
        End Function
    End Class

    Public Class Layout
        Inherits DBObject
        Friend Name As String
        Friend Overrides Function Record() As String
            Return "LAYOUT|name=" & Name
        End Function
    End Class

    Public Class ViewTableRecord
        Inherits SymbolTableRecord
        Public Property CenterPoint As Geometry.Point2d
        Public Property Width As Double
        Public Property Height As Double
    End Class
End Namespace
