' Registers AutoCAD user-interface extensions when the assembly loads and removes the menus when
' it unloads. Initialize adds three things: a default right-click menu item that runs a block jig
' demo, a menu item that runs a line demo when circles are right-clicked, and a handler that adds
' a tab to the Drafting Settings dialog. The menu fields keep the registered instances so
' Terminate can pass the same objects back for removal. A shared string holds the custom drafting
' setting, which a command prints.
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.Windows

Public Class Webcast_8_Demos
    Implements IExtensionApplication
    Dim m_ContextMenu As ContextMenuExtension
    Dim m_ObjectMenu As ContextMenuExtension

    ''' <summary>
    ''' Binds to an unmanaged export of acad.exe by its decorated entry point; it posts a command
    ''' string to AutoCAD's command line.
    ''' </summary>
    <DllImport("acad.exe", EntryPoint:="?acedPostCommand@@YAHPB_W@Z", CharSet:=CharSet.Unicode)> _
    Public Shared Function acedPostCommand(ByVal cmd As String) As Boolean
    End Function


    Public Sub Initialize() Implements IExtensionApplication.Initialize
        AddContextMenu()
        AddObject_RightClickMenu()
        AddTabToDraftingSettings()
    End Sub

    Public Sub Terminate() Implements IExtensionApplication.Terminate
        RemoveContextMenus()
    End Sub

#Region "Context Menu"

    Private Sub AddContextMenu()
        ' The editor is taken before the Try only for reporting errors, which relies on an active
        ' document existing at load time.
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor

        Try
            m_ContextMenu = New ContextMenuExtension
            m_ContextMenu.Title = "A Custom Menu"
            Dim mi As New MenuItem("Run DemoBlockRefJig")
            AddHandler mi.Click, AddressOf runBlockRefJigDemo_WhenClicked
            m_ContextMenu.MenuItems.Add(mi)
            'add my custom menu
            Application.AddDefaultContextMenuExtension(m_ContextMenu)
        Catch ex As System.Exception
            ed.WriteMessage("Error Adding Context Menu: " + ex.Message)
        End Try
    End Sub

    Private Sub AddObject_RightClickMenu()
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor

        Try
            m_ObjectMenu = New ContextMenuExtension
            m_ObjectMenu.Title = "An Object Menu"
            Dim mi As New MenuItem("Run addLinesDemo")
            AddHandler mi.Click, AddressOf run_addLinesDemo_WhenClicked
            m_ObjectMenu.MenuItems.Add(mi)
            'add my custom menu
            Dim objClass As Runtime.RXClass
            ' Tying the menu to the Circle runtime class limits it to selections of circles;
            ' RemoveContextMenus must use the same class to unregister it.
            objClass = Runtime.RXObject.GetClass(GetType(DatabaseServices.Circle))
            Application.AddObjectContextMenuExtension(objClass, m_ObjectMenu)
        Catch ex As System.Exception
            ed.WriteMessage("Error Adding Object Menu: " + ex.Message)
        End Try
    End Sub

    Public Sub runBlockRefJigDemo_WhenClicked()
        ' Menu click handlers run outside a command, so the document is locked before the demo
        ' changes the database; Using releases the lock afterward.
        Using lock As DocumentLock = _
                Application.DocumentManager.MdiActiveDocument.LockDocument()
            Call Webcast_7_Demos.BlockRefJigDemo()
            ' Posts the command string after the jig demo returns, while the lock is still held.
            acedPostCommand("CANCELCMD")
        End Using
    End Sub

    Public Sub run_addLinesDemo_WhenClicked()
        Using lock As DocumentLock = _
                Application.DocumentManager.MdiActiveDocument.LockDocument()
            Call Webcast_3_Demos.addLinesDemo()
        End Using
    End Sub


    Public Sub RemoveContextMenus()
        Try
            ' Each field is cleared after removal, so a second call removes nothing and does not
            ' fail.
            If Not m_ContextMenu Is Nothing Then
                Application.RemoveDefaultContextMenuExtension(m_ContextMenu)
                m_ContextMenu = Nothing
            End If

            If Not m_ObjectMenu Is Nothing Then
                Dim objClass As RXClass
                objClass = RXObject.GetClass(GetType(DatabaseServices.Circle))
                Application.RemoveObjectContextMenuExtension(objClass, m_ObjectMenu)
                m_ObjectMenu = Nothing
            End If
        Catch ex As System.Exception
            ' Failures during unload go only to debug output, not to the editor.
            System.Diagnostics.Debug.Print(ex.ToString())
        End Try
    End Sub


#End Region


#Region "Add Tab To Drafting Settings"

    Public Shared Sub AddTabToDraftingSettings()
        ' The handler fires each time the dialog opens, so a new control and tab are built per
        ' opening.
        AddHandler Application.DisplayingDraftingSettingsDialog, AddressOf myDraftingSettingsTabHandler
    End Sub

    Private Shared Sub myDraftingSettingsTabHandler( _
        ByVal sender As Object, _
        ByVal e As TabbedDialogEventArgs)

        Dim mySettingsUserControl As draftingSettingsTabCtrl = _
            New draftingSettingsTabCtrl
        ' The OK action is bound to this opening's own control instance, so OnOk runs on the
        ' control the user just edited.
        Dim myAction As TabbedDialogAction = _
          New TabbedDialogAction(AddressOf mySettingsUserControl.OnOk)

        Dim myTab As TabbedDialogExtension = _
          New TabbedDialogExtension(mySettingsUserControl, myAction)

        e.AddTab("Custom settings", myTab)

    End Sub

    ''' <summary>
    ''' Shared, so one value serves every instance and is what the command below prints.
    ''' </summary>
    Public Shared m_DraftingSetting As String = "Some Default Value"

    <CommandMethod("DemoDisplayCustomDraftingSetting")> _
    Public Sub getCustomDraftingSettingDemo()
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor

        ed.WriteMessage(m_DraftingSetting)
    End Sub

#End Region


End Class
