' Plain stand-in for the AutoCAD host, which can't be had here: a drawing database held in memory,
' with transactions, symbol tables, dictionaries and Xrecords.
Namespace Autodesk.AutoCAD.DatabaseServices
    Public Enum OpenMode
        ForRead
        ForWrite
    End Enum

    Public Enum DwgVersion
        AC1024
    End Enum

    Public Enum DxfCode
        Text = 1
        Real = 40
    End Enum

    Public Structure ObjectId
        Friend Obj As DBObject
        Public Shared ReadOnly Null As ObjectId

        Public ReadOnly Property IsNull As Boolean
            Get
                Return Obj Is Nothing
            End Get
        End Property

        Public ReadOnly Property IsValid As Boolean
            Get
                Return Obj IsNot Nothing
            End Get
        End Property

        Public Function GetObject(mode As OpenMode) As DBObject
            Return Obj.Database.TransactionManager.TopTransaction.GetObject(Me, mode)
        End Function

        Public Overrides Function ToString() As String
            Return "(" & Obj?.Handle & ")"
        End Function
    End Structure

    Public Class DBObject
        Friend Database As Database
        Friend Handle As String
        ' The object that holds this one, the objects it holds, and its name there.
        Friend Owner As DBObject
        Friend ReadOnly Children As New List(Of DBObject)
        Friend Key As String
        Friend ExtensionDictionaryObject As DBDictionary

        Public ReadOnly Property ObjectId As ObjectId
            Get
                Return If(Database Is Nothing, ObjectId.Null, New ObjectId With {.Obj = Me})
            End Get
        End Property

        Public ReadOnly Property Id As ObjectId
            Get
                Return ObjectId
            End Get
        End Property

        Public ReadOnly Property ExtensionDictionary As ObjectId
            Get
                Return If(ExtensionDictionaryObject Is Nothing, ObjectId.Null, ExtensionDictionaryObject.ObjectId)
            End Get
        End Property

        Public Sub CreateExtensionDictionary()
            If ExtensionDictionaryObject IsNot Nothing Then Return
            ExtensionDictionaryObject = New DBDictionary With {.Owner = Me}
            Database.Join(ExtensionDictionaryObject)
        End Sub

        Public Sub UpgradeOpen()
        End Sub

        ''' <summary>
        ''' Removes the object from its owner and database for good, as no abort restores it;
        ''' AutoCAD only marks it erased, and an aborted transaction brings it back.
        ''' </summary>
        Public Sub [Erase]()
            Dim db = Database
            Leave()
            db.RaiseErased(Me)
        End Sub

        ''' <summary>Makes the child a member of this object and of its database.</summary>
        Friend Function Adopt(child As DBObject) As ObjectId
            child.Owner = Me
            Children.Add(child)
            Return Database.Join(child)
        End Function

        ''' <summary>Takes the object out of its owner and its database again.</summary>
        Friend Sub Leave()
            Owner.Children.Remove(Me)
            If Owner.ExtensionDictionaryObject Is Me Then Owner.ExtensionDictionaryObject = Nothing
            Database.Objects.Remove(Me)
            Database = Nothing
        End Sub

        ''' <summary>The child of that name, ignoring case, or Nothing.</summary>
        Friend Function Find(name As String) As DBObject
            Return Children.FirstOrDefault(Function(c) String.Equals(c.Key, name, StringComparison.OrdinalIgnoreCase))
        End Function

        Friend Function Entry(name As String) As ObjectId
            Dim child = Find(name)
            If child Is Nothing Then Throw New KeyNotFoundException("No entry named " & name)
            Return child.ObjectId
        End Function

        Friend Function ChildIds() As IEnumerator(Of ObjectId)
            Return Children.Select(Function(c) c.ObjectId).ToList.GetEnumerator
        End Function
    End Class

    Public Class SymbolTable
        Inherits DBObject

        Public Function Has(name As String) As Boolean
            Return Find(name) IsNot Nothing
        End Function

        Default Public ReadOnly Property Item(name As String) As ObjectId
            Get
                Return Entry(name)
            End Get
        End Property

        ''' <summary>
        ''' A name already in the table is added again, unlike AutoCAD, which throws for a duplicate
        ''' record name.
        ''' </summary>
        Public Function Add(record As SymbolTableRecord) As ObjectId
            Return Adopt(record)
        End Function
    End Class

    Public Class BlockTable
        Inherits SymbolTable
    End Class

    Public Class LayerTable
        Inherits SymbolTable
    End Class

    Public Class SymbolTableRecord
        Inherits DBObject

        Public Property Name As String
            Get
                Return Key
            End Get
            Set(value As String)
                Key = value
            End Set
        End Property
    End Class

    Public Class LayerTableRecord
        Inherits SymbolTableRecord
        Public Property Color As Colors.Color
    End Class

    Public Class BlockTableRecord
        Inherits SymbolTableRecord
        Public Const ModelSpace As String = "*Model_Space"
        Public Const PaperSpace As String = "*Paper_Space"

        Public Function AppendEntity(entity As Entity) As ObjectId
            Return Adopt(entity)
        End Function

        Public ReadOnly Property HasAttributeDefinitions As Boolean
            Get
                Return Children.OfType(Of AttributeDefinition).Any
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of ObjectId)
            Return ChildIds()
        End Function
    End Class

    Public Class DBDictionary
        Inherits DBObject

        Public Function Contains(key As String) As Boolean
            Return Find(key) IsNot Nothing
        End Function

        Public Function GetAt(key As String) As ObjectId
            Return Entry(key)
        End Function

        ''' <summary>
        ''' An existing key gets a second entry here, while AutoCAD's SetAt replaces the object
        ''' stored under that key.
        ''' </summary>
        Public Function SetAt(key As String, value As DBObject) As ObjectId
            value.Key = key
            Return Adopt(value)
        End Function
    End Class

    Public Class Xrecord
        Inherits DBObject
        Public Property Data As ResultBuffer
    End Class

    Public Structure TypedValue
        Public ReadOnly Property TypeCode As Short
        Public ReadOnly Property Value As Object

        Public Sub New(typeCode As Integer, value As Object)
            Me.TypeCode = typeCode
            Me.Value = value
        End Sub
    End Structure

    Public Class ResultBuffer
        Private ReadOnly Values As TypedValue()

        Public Sub New(ParamArray values As TypedValue())
            Me.Values = values
        End Sub

        Public Function GetEnumerator() As ResultBufferEnumerator
            Return New ResultBufferEnumerator With {.Values = Values}
        End Function
    End Class

    Public Class ResultBufferEnumerator
        Friend Values As TypedValue()
        Private Index As Integer = -1

        Public Function MoveNext() As Boolean
            Index += 1
            Return Index < Values.Length
        End Function

        Public ReadOnly Property Current As TypedValue
            Get
                Return Values(Index)
            End Get
        End Property
    End Class

    Public Class FullSubentityPath
        Private ReadOnly Ids As ObjectId()

        Friend Sub New(ParamArray ids As ObjectId())
            Me.Ids = ids
        End Sub

        Public Function GetObjectIds() As ObjectId()
            Return Ids
        End Function
    End Class

    Public Class ObjectEventArgs
        Inherits EventArgs
        Public ReadOnly Property DBObject As DBObject

        Friend Sub New(obj As DBObject)
            DBObject = obj
        End Sub
    End Class

    Public Class ObjectErasedEventArgs
        Inherits ObjectEventArgs
        Public ReadOnly Property Erased As Boolean

        Friend Sub New(obj As DBObject, erased As Boolean)
            MyBase.New(obj)
            Me.Erased = erased
        End Sub
    End Class

    Public Class Database
        Implements IDisposable
        Friend ReadOnly Objects As New List(Of DBObject)
        Private LastHandle As Integer
        Public ReadOnly Property TransactionManager As New TransactionManager
        Public ReadOnly Property BlockTableId As ObjectId
        Public ReadOnly Property LayerTableId As ObjectId
        Public ReadOnly Property NamedObjectsDictionaryId As ObjectId
        Public Event ObjectAppended(sender As Object, e As ObjectEventArgs)
        Public Event ObjectErased(sender As Object, e As ObjectErasedEventArgs)

        ''' <summary>A new drawing: model and paper space, layer "0" and the named objects dictionary.</summary>
        Public Sub New(buildDefaultDrawing As Boolean, noDocument As Boolean)
            ' Both flags are ignored: this small drawing is always built, whereas AutoCAD leaves
            ' the database empty when buildDefaultDrawing is False.
            Dim blocks As New BlockTable, layers As New LayerTable
            BlockTableId = Join(blocks)
            blocks.Add(New BlockTableRecord With {.Name = BlockTableRecord.ModelSpace})
            blocks.Add(New BlockTableRecord With {.Name = BlockTableRecord.PaperSpace})
            LayerTableId = Join(layers)
            layers.Add(New LayerTableRecord With {.Name = "0", .Color = Colors.Color.FromColorIndex(Colors.ColorMethod.ByAci, 7)})
            NamedObjectsDictionaryId = Join(New DBDictionary)
        End Sub

        ''' <summary>
        ''' Always model space, unlike AutoCAD, which gives the paper space block while a layout is
        ''' current.
        ''' </summary>
        Public ReadOnly Property CurrentSpaceId As ObjectId
            Get
                Return BlockTableId.Obj.Entry(BlockTableRecord.ModelSpace)
            End Get
        End Property

        ''' <summary>Gives the object a handle; the open transaction takes it back if it isn't committed.</summary>
        Friend Function Join(obj As DBObject) As ObjectId
            obj.Database = Me
            LastHandle += 1
            obj.Handle = Hex(LastHandle)
            Objects.Add(obj)
            TransactionManager.TopTransaction?.Joined.Add(obj)
            RaiseEvent ObjectAppended(Me, New ObjectEventArgs(obj))
            Return obj.ObjectId
        End Function

        Friend Sub RaiseErased(obj As DBObject)
            RaiseEvent ObjectErased(Me, New ObjectErasedEventArgs(obj, True))
        End Sub

        ''' <summary>No DWG encoder can be had here: writes the version, then a line an object.</summary>
        Public Sub SaveAs(fileName As String, version As DwgVersion)
            File.WriteAllLines(fileName, {version.ToString}.Concat(
                Objects.Select(Function(o) (o.Handle & " " & o.GetType.Name & " " & o.Key).TrimEnd)))
        End Sub

        Public Sub CloseInput(closeFile As Boolean)
        End Sub

        ''' <summary>Lets the drawing's objects go.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Objects.Clear()
        End Sub
    End Class

    Public Class TransactionManager
        Friend ReadOnly Open As New List(Of Transaction)

        Public Function StartTransaction() As Transaction
            Dim tr As New Transaction With {.Manager = Me}
            Open.Add(tr)
            Return tr
        End Function

        Friend ReadOnly Property TopTransaction As Transaction
            Get
                Return Open.LastOrDefault
            End Get
        End Property
    End Class

    Public Class Transaction
        Implements IDisposable
        Friend Manager As TransactionManager
        ' The objects that joined the database under this transaction.
        Friend ReadOnly Joined As New List(Of DBObject)

        ''' <summary>
        ''' Ignores the mode, so objects opened for read can be changed, unlike AutoCAD, which
        ''' throws then.
        ''' </summary>
        Public Function GetObject(id As ObjectId, mode As OpenMode) As DBObject
            Return id.Obj
        End Function

        ''' <summary>
        ''' Does nothing, as Join already hands new objects to the top transaction; AutoCAD's
        ''' transaction takes charge of a new object only through this call.
        ''' </summary>
        Public Sub AddNewlyCreatedDBObject(obj As DBObject, add As Boolean)
        End Sub

        ''' <summary>Keeps the objects; an enclosing transaction may still take them back.</summary>
        Public Sub Commit()
            Manager.Open.Remove(Me)
            Manager.TopTransaction?.Joined.AddRange(Joined)
            Joined.Clear()
        End Sub

        ''' <summary>Without Commit, every object that joined under this transaction leaves again.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Manager.Open.Remove(Me)
            ' Only added objects leave: changed properties and erasures stay, whereas an AutoCAD
            ' abort undoes every change made through the transaction.
            For Each obj In Enumerable.Reverse(Joined)
                If obj.Database IsNot Nothing Then obj.Leave()
            Next
        End Sub
    End Class

    Public Class HostApplicationServices
        Public Shared ReadOnly Property WorkingDatabase As Database
            Get
                ' Read-only and tied to the active document, whereas AutoCAD lets a plug-in set
                ' the working database.
                Return AcadApp.DocumentManager.MdiActiveDocument.Database
            End Get
        End Property
    End Class
End Namespace
