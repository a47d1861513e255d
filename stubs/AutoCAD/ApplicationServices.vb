' Stand-in for AutoCAD's .NET API, namespaces ApplicationServices, Windows and Interop: documents, the
' palette window and the purge of the document's COM object. Not Autodesk's code: only the members that
' ZalnoVel, the other stand-ins and the host call.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

Namespace Autodesk.AutoCAD.ApplicationServices

    Public Class Document
        Public ReadOnly Property Name As String
        Public ReadOnly Property Database As Database
        Public ReadOnly Property Editor As Editor
        Public Event ImpliedSelectionChanged As EventHandler
        Public Event CommandEnded As CommandEventHandler

        Friend Sub New(fileName As String)
            Name = fileName
            Database = New Database(False, False)
            Database.ReadDwgFile(fileName, IO.FileShare.ReadWrite, False, "")
            For Each block As BlockTableRecord In Database.Records(Of BlockTableRecord)(Database.BlockTableId)
                If block.IsFromExternalReference Then Database.ResolveXref(block)
            Next
            Editor = New Editor(Me)
        End Sub

        Public ReadOnly Property TransactionManager As TransactionManager
            Get
                Return Database.TransactionManager
            End Get
        End Property

        ''' <summary>
        ''' In this stub the returned lock locks nothing and its Dispose does nothing, whereas
        ''' AutoCAD's LockDocument takes a real document lock that Dispose releases.
        ''' </summary>
        Public Function LockDocument() As DocumentLock
            Return New DocumentLock()
        End Function

        Friend Sub OnImpliedSelectionChanged()
            RaiseEvent ImpliedSelectionChanged(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Raised by the host after each command line.</summary>
        Friend Sub OnCommandEnded(globalCommandName As String)
            RaiseEvent CommandEnded(Me, New CommandEventArgs(globalCommandName))
        End Sub
    End Class

    Public Class DocumentLock
        Implements IDisposable

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Delegate Sub CommandEventHandler(sender As Object, e As CommandEventArgs)

    Public Class CommandEventArgs
        Inherits EventArgs

        Public ReadOnly Property GlobalCommandName As String

        Friend Sub New(globalCommandName As String)
            Me.GlobalCommandName = globalCommandName
        End Sub
    End Class

    Public Delegate Sub DocumentCollectionEventHandler(sender As Object, e As DocumentCollectionEventArgs)

    Public Class DocumentCollectionEventArgs
        Inherits EventArgs

        Public ReadOnly Property Document As Document

        Friend Sub New(document As Document)
            Me.Document = document
        End Sub
    End Class

    Public Class DocumentCollection
        Public ReadOnly Property MdiActiveDocument As Document
        Public Event DocumentActivated As DocumentCollectionEventHandler

        ''' <summary>Opens a drawing with its xrefs resolved and makes it the active document.</summary>
        Public Function Open(fileName As String) As Document
            _MdiActiveDocument = New Document(IO.Path.GetFullPath(fileName))
            RaiseEvent DocumentActivated(Me, New DocumentCollectionEventArgs(_MdiActiveDocument))
            Return _MdiActiveDocument
        End Function
    End Class

End Namespace

Namespace Autodesk.AutoCAD.ApplicationServices.Core

    Public NotInheritable Class Application
        Public Shared ReadOnly Property DocumentManager As New DocumentCollection()
    End Class

End Namespace

Namespace Autodesk.AutoCAD.Windows

    ''' <summary>A window with a tab for each control added.</summary>
    Public Class PaletteSet
        Inherits System.Windows.Forms.Form

        Private ReadOnly Tabs As New System.Windows.Forms.TabControl With {.Dock = System.Windows.Forms.DockStyle.Fill}

        ''' <summary>
        ''' toolId is ignored in this stub, whereas AutoCAD uses it to keep the palette set's size
        ''' and position between sessions.
        ''' </summary>
        Public Sub New(name As String, toolId As Guid)
            Text = name
            Controls.Add(Tabs)
        End Sub

        Public Sub Add(name As String, control As System.Windows.Forms.Control)
            Dim page As New System.Windows.Forms.TabPage(name)
            control.Dock = System.Windows.Forms.DockStyle.Fill
            page.Controls.Add(control)
            Tabs.TabPages.Add(page)
        End Sub
    End Class

End Namespace

Namespace Autodesk.AutoCAD.Interop

    Public Class AcadDocument
        Private ReadOnly Document As ApplicationServices.Document

        Public Sub New(document As ApplicationServices.Document)
            Me.Document = document
        End Sub

        ''' <summary>Erases layers that no entity uses (not 0, the current layer or xref-dependent ones) and
        ''' blocks that nothing inserts (not layouts or xrefs).</summary>
        Public Sub PurgeAll()
            ' This stub purges only layers and blocks, whereas AutoCAD's PurgeAll also purges
            ' other unused named objects such as linetypes and text styles.
            Dim db As Database = Document.Database
            Dim entities As List(Of Entity) = db.Records(Of BlockTableRecord)(db.BlockTableId).SelectMany(Function(b) b.Select(Function(i) CType(i.Obj, Entity))).ToList()
            Dim usedLayers As New HashSet(Of String)(entities.Select(Function(e) e.Layer), StringComparer.OrdinalIgnoreCase)
            Dim usedBlocks As New HashSet(Of String)(entities.OfType(Of BlockReference).Select(Function(b) b.Name), StringComparer.OrdinalIgnoreCase)
            For Each layer As LayerTableRecord In db.Records(Of LayerTableRecord)(db.LayerTableId)
                If layer.Name <> "0" AndAlso Not layer.ObjectId.Equals(db.Clayer) AndAlso Not layer.Name.Contains("|") AndAlso Not usedLayers.Contains(layer.Name) Then layer.Erase()
            Next
            For Each block As BlockTableRecord In db.Records(Of BlockTableRecord)(db.BlockTableId)
                If Not block.IsLayout AndAlso Not block.IsFromExternalReference AndAlso Not usedBlocks.Contains(block.Name) Then block.Erase()
            Next
        End Sub
    End Class

End Namespace
