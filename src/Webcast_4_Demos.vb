Imports System.Data.OleDb
Imports System.Collections.Generic

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime

Imports Autodesk.AutoCAD.Windows


Imports Autodesk.AutoCAD.Colors

Imports Autodesk.AutoCAD.Geometry
Imports AcadApp = Autodesk.AutoCAD.ApplicationServices.Application
Imports System.Windows.Forms

''' <summary>
''' Palette and control are Shared, so every document and every command instance uses the same
''' single palette.
''' </summary>
Public Class Webcast_4_Demos
    'The palette (dock able window)
    Public Shared m_PaletteSet As PaletteSet
    Public Shared m_UserCtrl As UserControl1

    ' This command will open our palette window
    <CommandMethod("demoPalette")> Public Sub paletteDemo()
        ' The palette is built once per session; later runs only show it again. The GUID
        ' identifies the palette set, so it must stay constant for AutoCAD to restore its size and
        ' docking.
        If m_PaletteSet Is Nothing Then
            m_PaletteSet = New PaletteSet("Demo Palette", New Guid("D915E49E-45C8-41FD-AC60-B4D3696D93C8"))
            m_UserCtrl = New UserControl1
            m_PaletteSet.Add("Demo Palette ", m_UserCtrl)
        End If
        m_PaletteSet.Visible = True
    End Sub

    'This will add our Demo Events
    <CommandMethod("DemoEvents")> Public Sub eventsDemo()
        'Make sure we've opened our palette first
        If m_PaletteSet Is Nothing Then
            ' The handlers below write into m_UserCtrl, so events must not be attached before the
            ' palette exists.
            Dim ed As Editor = AcadApp.DocumentManager.MdiActiveDocument.Editor
            ed.WriteMessage(vbCr & "Run the DemoPalette command first")
            Return
        End If

        'Get a reference to the db
        Dim acDb As Database = AcadApp.DocumentManager.MdiActiveDocument.Database

        'Connect to the ObjectAppended Event
        ' Each handler is removed before it is added, so running the command again attaches it
        ' only once.
        RemoveHandler acDb.ObjectAppended, AddressOf objectAppended
        AddHandler acDb.ObjectAppended, AddressOf objectAppended

        'Connect to the ObjectErased Event
        RemoveHandler acDb.ObjectErased, AddressOf objectErased
        AddHandler acDb.ObjectErased, AddressOf objectErased

        'Get a reference to the document
        Dim acDoc As Document = AcadApp.DocumentManager.MdiActiveDocument

        'Connect to the CommandEnded Event
        RemoveHandler acDoc.CommandEnded, AddressOf cmdEnded
        AddHandler acDoc.CommandEnded, AddressOf cmdEnded
    End Sub


    'This is our ObjectAppendedProc (Connected via AddHandle), it will be fired anytime an object is added to the Database.
    Private Sub objectAppended(ByVal sender As Object, ByVal e As ObjectEventArgs)
        'This event will pass out a reference to the appended object
        'lets write the type of object to a listbox
        m_UserCtrl.ListBox1.Items.Add(e.DBObject.GetType.ToString)


    End Sub

    'This is our ObjectErasedProc(Connected via AddHandle), it will be fired anytime an object is erased from the Database.
    Private Sub objectErased(ByVal sender As Object, ByVal e As ObjectErasedEventArgs)
        'Remove the erased object from the listbox
        Dim strObj As String

        ' ObjectErased also fires on unerase with Erased False. Those calls are ignored, so
        ' unerased objects are not listed again.
        If e.Erased Then
            ' Items are type-name strings. Only the first entry matching the erased object's type
            ' is removed, not the entry for that specific object.
            For Each strObj In m_UserCtrl.ListBox1.Items
                If strObj = e.DBObject.GetType.ToString Then
                    m_UserCtrl.ListBox1.Items.Remove(strObj)
                    ' Returning right after Remove keeps the loop from continuing over a
                    ' collection it has just modified.
                    Return
                End If
            Next
        End If

    End Sub

    'This is our EndCmdProc(Connected via AddHandle), it will be fired anytime an AutoCAD command is terminated
    Public Sub cmdEnded(ByVal o As Object, ByVal e As CommandEventArgs)
        ' The message goes to whichever document is active, not necessarily the one that raised
        ' the event.
        Dim ed As Editor = AcadApp.DocumentManager.MdiActiveDocument.Editor
        ed.WriteMessage("You ran the command " & e.GlobalCommandName & ControlChars.CrLf)
    End Sub


    'This will remove our Demo Events
    <CommandMethod("DemoRemoveEvents")> Public Sub removeEventsDemo()
        'Get a reference to the local database
        Dim acDb As Database = AcadApp.DocumentManager.MdiActiveDocument.Database

        'Disconnect the event
        RemoveHandler acDb.ObjectAppended, AddressOf objectAppended
        ' RemoveHandler only detaches delegates bound to this same instance and this same
        ' database. Removing one that was never attached does nothing.
        RemoveHandler acDb.ObjectErased, AddressOf objectErased

        Dim acDoc As Document = AcadApp.DocumentManager.MdiActiveDocument

        'RemoveHandler our cmdEndedproc
        RemoveHandler acDoc.CommandEnded, AddressOf cmdEnded
    End Sub


End Class
