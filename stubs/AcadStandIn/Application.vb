' Plain stand-in for the AutoCAD host, which can't be had here: the application, its document,
' the palette window and the menus and dialog tabs that the plug-in registers.
Namespace Autodesk.AutoCAD.ApplicationServices
    Public NotInheritable Class Application
        Public Shared ReadOnly Property DocumentManager As New DocumentCollection
        Friend Shared ReadOnly SystemVariables As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        ' Context menus: for the objects of a class, or for empty space where the class is Nothing.
        Friend Shared ReadOnly Menus As New List(Of (ForClass As Type, Menu As ContextMenuExtension))
        Public Shared Event DisplayingDraftingSettingsDialog(sender As Object, e As TabbedDialogEventArgs)

        ''' <summary>
        ''' Stores any name and value unchecked, unlike AutoCAD, which throws for an unknown
        ''' variable name.
        ''' </summary>
        Public Shared Sub SetSystemVariable(name As String, value As Object)
            SystemVariables(name) = value
        End Sub

        Public Shared Sub AddDefaultContextMenuExtension(menu As ContextMenuExtension)
            Menus.Add((Nothing, menu))
        End Sub

        Public Shared Sub RemoveDefaultContextMenuExtension(menu As ContextMenuExtension)
            Menus.Remove((Nothing, menu))
        End Sub

        Public Shared Sub AddObjectContextMenuExtension(forClass As RXClass, menu As ContextMenuExtension)
            Menus.Add((forClass.Type, menu))
        End Sub

        Public Shared Sub RemoveObjectContextMenuExtension(forClass As RXClass, menu As ContextMenuExtension)
            Menus.Remove((forClass.Type, menu))
        End Sub

        ''' <summary>Starts a session: a new drawing, and no dialog handlers left from before.</summary>
        Friend Shared Sub NewSession()
            DisplayingDraftingSettingsDialogEvent = Nothing
            DocumentManager.MdiActiveDocument = New Document
        End Sub

        Friend Shared Sub RaiseDisplayingDraftingSettingsDialog(e As TabbedDialogEventArgs)
            RaiseEvent DisplayingDraftingSettingsDialog(Nothing, e)
        End Sub
    End Class

    Public Class DocumentCollection
        Public Property MdiActiveDocument As Document
    End Class

    Public Class Document
        Public ReadOnly Property Database As New Database(True, False)
        Public ReadOnly Property Editor As Editor
        Public Event CommandEnded(sender As Object, e As CommandEventArgs)

        Public Sub New()
            Editor = New Editor(Me)
        End Sub

        Public ReadOnly Property TransactionManager As TransactionManager
            Get
                Return Database.TransactionManager
            End Get
        End Property

        Public Function LockDocument() As DocumentLock
            ' Locks nothing, and Dispose does nothing; AutoCAD keeps the document locked until the
            ' lock is disposed.
            Return New DocumentLock
        End Function

        Friend Sub RaiseCommandEnded(globalCommandName As String)
            RaiseEvent CommandEnded(Me, New CommandEventArgs With {.GlobalCommandName = globalCommandName})
        End Sub
    End Class

    Public Class DocumentLock
        Implements IDisposable

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class CommandEventArgs
        Inherits EventArgs
        Public Property GlobalCommandName As String
    End Class

    Public Delegate Sub TabbedDialogAction()

    Public Class TabbedDialogExtension
        Friend ReadOnly Control As Control
        Friend ReadOnly Action As TabbedDialogAction

        Public Sub New(control As Control, action As TabbedDialogAction)
            Me.Control = control
            Me.Action = action
        End Sub
    End Class

    Public Class TabbedDialogEventArgs
        Inherits EventArgs
        Friend ReadOnly Tabs As New List(Of (Name As String, Tab As TabbedDialogExtension))

        Public Sub AddTab(name As String, tab As TabbedDialogExtension)
            Tabs.Add((name, tab))
        End Sub
    End Class
End Namespace

Namespace Autodesk.AutoCAD.Windows
    ''' <summary>A plain window titled with the palette's name.</summary>
    Public Class PaletteSet
        Private ReadOnly Window As New Form

        ''' <summary>
        ''' Ignores the id, which AutoCAD uses to restore the palette set's layout between sessions.
        ''' </summary>
        Public Sub New(name As String, id As Guid)
            Window.Text = name
        End Sub

        ''' <summary>
        ''' Ignores the name and fills the one window with each control, where AutoCAD gives each
        ''' control its own named tab.
        ''' </summary>
        Public Sub Add(name As String, control As Control)
            control.Dock = DockStyle.Fill
            Window.Controls.Add(control)
        End Sub

        Public WriteOnly Property Visible As Boolean
            Set(value As Boolean)
                Window.Visible = value
            End Set
        End Property
    End Class

    Public Class ContextMenuExtension
        Public Property Title As String
        Public ReadOnly Property MenuItems As New List(Of MenuItem)
    End Class

    Public Class MenuItem
        Public ReadOnly Property Text As String
        Public Event Click(sender As Object, e As EventArgs)

        Public Sub New(text As String)
            Me.Text = text
        End Sub

        Friend Sub PerformClick()
            RaiseEvent Click(Me, EventArgs.Empty)
        End Sub
    End Class
End Namespace
