' Plain stand-in for the AutoCAD host, which can't be had here: a console that loads the plug-in as
' NETLOAD would and runs the commands typed at its Command: prompt as AutoCAD's command line does.
Namespace AcadStandIn
    Public Module Host
        Private Lines As Concurrent.ConcurrentQueue(Of String)
        Private Commands As Dictionary(Of String, Action)
        Private Instances As Dictionary(Of Type, Object)

        ''' <summary>mono AcadStandIn.exe PLUGIN.dll</summary>
        Sub Main(args As String())
            Run(Assembly.LoadFrom(args(0)), Console.In)
        End Sub

        ''' <summary>One session: loads the plug-in into a new drawing, runs the input's commands until
        ''' QUIT or the end of input, then unloads the plug-in.</summary>
        Public Sub Run(plugin As Assembly, input As TextReader)
            AcadApp.NewSession()
            Instances = New Dictionary(Of Type, Object)
            Commands = New Dictionary(Of String, Action)(StringComparer.OrdinalIgnoreCase) From {
                {"CIRCLE", AddressOf DrawCircle}, {"ERASE", AddressOf EraseEntity}, {"ATTDEF", AddressOf DefineAttribute},
                {"RIGHTCLICK", AddressOf RightClick}, {"DSETTINGS", AddressOf DraftingSettings}}
            For Each method In plugin.GetTypes.SelectMany(Function(t) t.GetMethods)
                Dim command = method.GetCustomAttribute(Of CommandMethodAttribute)
                If command IsNot Nothing Then Commands(command.GlobalName) = Sub() method.Invoke(If(method.IsStatic, Nothing, Instance(method.DeclaringType)), Nothing)
            Next
            Dim applications = plugin.GetTypes.Where(Function(t) GetType(IExtensionApplication).IsAssignableFrom(t)).
                Select(Function(t) DirectCast(Instance(t), IExtensionApplication)).ToList
            applications.ForEach(Sub(a) a.Initialize())

            ' Standard input is read on a thread of its own, so that the forms stay alive while the host waits.
            Dim queue As New Concurrent.ConcurrentQueue(Of String)
            Lines = queue
            Dim reader As New Thread(Sub()
                                         Dim line As String
                                         Do
                                             line = input.ReadLine()
                                             queue.Enqueue(line)
                                         Loop Until line Is Nothing
                                     End Sub) With {.IsBackground = True}
            reader.Start()
            Do
                Console.Write(vbLf & "Command: ")
                Dim line = ReadLine()
                If line Is Nothing OrElse line.Trim.Equals("QUIT", StringComparison.OrdinalIgnoreCase) Then Exit Do
                Execute(line.Trim)
            Loop
            applications.ForEach(Sub(a) a.Terminate())
        End Sub

        ''' <summary>The one instance of the class for this session, as AutoCAD keeps one a document.</summary>
        Private Function Instance(type As Type) As Object
            If Not Instances.ContainsKey(type) Then Instances(type) = Activator.CreateInstance(type, True)
            Return Instances(type)
        End Function

        Private Sub Execute(line As String)
            Dim document = AcadApp.DocumentManager.MdiActiveDocument
            Dim point As Point3d, command As Action = Nothing
            If TryParsePoint(line, point) Then
                document.Editor.MoveCursor(point)
            ElseIf Commands.TryGetValue(line, command) Then
                Try
                    command()
                Catch ex As Exception
                    Console.WriteLine(If(ex.InnerException, ex).Message)
                End Try
                document.RaiseCommandEnded(line.ToUpperInvariant)
            ElseIf line <> "" Then
                Console.Write("Unknown command """ & line.ToUpperInvariant & """.")
            End If
        End Sub

        ''' <summary>The next line of input, pumping the forms' events while it waits; Nothing at the end.</summary>
        Friend Function ReadLine() As String
            Dim line As String = Nothing
            Do Until Lines.TryDequeue(line)
                If System.Windows.Forms.Application.OpenForms.Count > 0 Then System.Windows.Forms.Application.DoEvents()
                Thread.Sleep(10)
            Loop
            If line Is Nothing Then Lines.Enqueue(Nothing)
            Return line
        End Function

        ''' <summary>A typed point: x,y or x,y,z.</summary>
        Friend Function TryParsePoint(text As String, ByRef point As Point3d) As Boolean
            Dim parts = text.Split(","c), values(2) As Double
            If parts.Length < 2 OrElse parts.Length > 3 Then Return False
            For i = 0 To parts.Length - 1
                If Not Double.TryParse(parts(i), NumberStyles.Float, CultureInfo.InvariantCulture, values(i)) Then Return False
            Next
            point = New Point3d(values(0), values(1), values(2))
            Return True
        End Function

        Private Function Editor() As Editor
            Return AcadApp.DocumentManager.MdiActiveDocument.Editor
        End Function

        ' The host's own commands read their answers through these; a cancelled answer ends the command.
        Private Function Ask(message As String) As String
            Dim answer = Editor.GetString(New PromptStringOptions(message) With {.AllowSpaces = True})
            If answer.Status <> PromptStatus.OK Then Throw New OperationCanceledException("*Cancel*")
            Return answer.StringResult
        End Function

        Private Function AskPoint(message As String) As Point3d
            Dim answer = Editor.GetPoint(New PromptPointOptions(message))
            If answer.Status <> PromptStatus.OK Then Throw New OperationCanceledException("*Cancel*")
            Return answer.Value
        End Function

        ''' <summary>Runs the change in a transaction on the drawing and commits it.</summary>
        Private Sub Change(work As Action(Of Transaction, Database))
            Dim db = Editor.Document.Database
            Using tr = db.TransactionManager.StartTransaction
                work(tr, db)
                tr.Commit()
            End Using
        End Sub

        ''' <summary>CIRCLE: centre point and radius; the circle goes into the current space.</summary>
        Private Sub DrawCircle()
            Dim center = AskPoint("Center point: ")
            Dim radius = Double.Parse(Ask("Radius: "), CultureInfo.InvariantCulture)
            Change(Sub(tr, db) DirectCast(tr.GetObject(db.CurrentSpaceId, DatabaseServices.OpenMode.ForWrite), BlockTableRecord).
                       AppendEntity(New Circle(center, Vector3d.ZAxis, radius)))
        End Sub

        ''' <summary>ERASE: the entity at a point.</summary>
        Private Sub EraseEntity()
            Dim picked = Editor.GetEntity("Select object: ")
            If picked.Status = PromptStatus.OK Then Change(Sub(tr, db) tr.GetObject(picked.ObjectId, DatabaseServices.OpenMode.ForWrite).Erase())
        End Sub

        ''' <summary>ATTDEF: adds an attribute definition to a block, which is made where it is missing.</summary>
        Private Sub DefineAttribute()
            Dim name = Ask("Block name: "), tag = Ask("Tag: ")
            Dim position = AskPoint("Position in the block: ")
            Change(Sub(tr, db)
                       Dim blocks As BlockTable = tr.GetObject(db.BlockTableId, DatabaseServices.OpenMode.ForWrite)
                       If Not blocks.Has(name) Then blocks.Add(New BlockTableRecord With {.Name = name})
                       DirectCast(tr.GetObject(blocks(name), DatabaseServices.OpenMode.ForWrite), BlockTableRecord).
                           AppendEntity(New AttributeDefinition With {.Tag = tag, .Position = position})
                   End Sub)
        End Sub

        ''' <summary>RIGHTCLICK: the menus for the entity at a point, or the default menus on empty space.</summary>
        Private Sub RightClick()
            Dim picked = Editor.Pick(AskPoint("Point: "))
            Dim entity = If(picked.Count = 0, Nothing, picked(0).Obj)
            Dim items As New List(Of Autodesk.AutoCAD.Windows.MenuItem)
            For Each registered In AcadApp.Menus.Where(Function(m) If(entity Is Nothing,
                    m.ForClass Is Nothing, m.ForClass IsNot Nothing AndAlso m.ForClass.IsInstanceOfType(entity))).ToList
                Console.WriteLine(registered.Menu.Title)
                For Each item In registered.Menu.MenuItems
                    items.Add(item)
                    Console.WriteLine("  " & items.Count & ". " & item.Text)
                Next
            Next
            If items.Count = 0 Then Return
            Dim number As Integer
            If Integer.TryParse(Ask("Item number: "), number) AndAlso number >= 1 AndAlso number <= items.Count Then items(number - 1).PerformClick()
        End Sub

        ''' <summary>DSETTINGS: the modal Drafting Settings window with a tab for each added extension;
        ''' OK runs each extension's action, then closes, and Cancel only closes.</summary>
        Private Sub DraftingSettings()
            Dim e As New TabbedDialogEventArgs
            AcadApp.RaiseDisplayingDraftingSettingsDialog(e)
            Using dialog As New Form With {.Text = "Drafting Settings"}
                Dim tabs As New TabControl With {.Dock = DockStyle.Fill}
                For Each added In e.Tabs
                    Dim page As New TabPage(added.Name)
                    added.Tab.Control.Dock = DockStyle.Fill
                    page.Controls.Add(added.Tab.Control)
                    tabs.TabPages.Add(page)
                Next
                Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
                Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Dock = DockStyle.Bottom}
                dialog.Controls.AddRange({tabs, ok, cancel})
                dialog.AcceptButton = ok
                dialog.CancelButton = cancel
                AddHandler ok.Click, Sub() e.Tabs.ForEach(Sub(added) added.Tab.Action())
                dialog.ShowDialog()
            End Using
        End Sub
    End Module
End Namespace
