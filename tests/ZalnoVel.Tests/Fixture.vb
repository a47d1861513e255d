Imports System.Reflection
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices

' Tests share the console's standard input, the active document and WinForms: none run in parallel.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drawings written as stand-in drawing files, the active document, prompt answers on standard input,
''' and a user's answer to a message box or file dialog.
''' </summary>
Module Fixture

    ''' <summary>A new folder without dots in its path.</summary>
    Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "zv" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>Writes a drawing whose records have their fields separated by spaces.</summary>
    Function WriteDrawing(file As String, ParamArray records As String()) As String
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        IO.File.WriteAllLines(file, records.Select(Function(r) r.Replace(" ", vbTab)))
        Return file
    End Function

    ''' <summary>Opens the drawing as the active document; the lines answer its prompts.</summary>
    Function OpenWithAnswers(file As String, ParamArray answers As String()) As Document
        Console.SetIn(New StringReader(String.Join(vbLf, answers) & vbLf))
        Return Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.Open(file)
    End Function

    Function Layer(doc As Document, name As String) As LayerTableRecord
        Dim layers As LayerTable = doc.Database.LayerTableId.Open(OpenMode.ForRead)
        Return If(layers.Has(name), layers(name).Open(OpenMode.ForRead), Nothing)
    End Function

    Function Block(doc As Document, name As String) As IEnumerable(Of Entity)
        Dim blocks As BlockTable = doc.Database.BlockTableId.Open(OpenMode.ForRead)
        Return CType(blocks(name).Open(OpenMode.ForRead), BlockTableRecord).Select(Function(id) CType(id.Open(OpenMode.ForRead), Entity))
    End Function

    Function Xref(doc As Document, name As String) As BlockTableRecord
        Dim blocks As BlockTable = doc.Database.BlockTableId.Open(OpenMode.ForRead)
        Return blocks(name).Open(OpenMode.ForRead)
    End Function

    ''' <summary>Runs click while a timer answers each modal form as a user would: a file dialog gets
    ''' fileName typed into its name box and its Save/Open button pressed, a message box its OK button.
    ''' Returns the text of the last message box, or "".</summary>
    Function Answering(click As Action, Optional fileName As String = Nothing) As String
        Dim said As String = ""
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                Dim dialog As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal AndAlso f.Visible)
                If dialog Is Nothing Then Return
                Dim message As FieldInfo = dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                If message IsNot Nothing Then
                    said = CStr(message.GetValue(dialog))
                Else
                    dialog.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = fileName
                End If
                dialog.Controls.OfType(Of Button)().First(Function(b) {"OK", "Save", "Open"}.Contains(b.Text)).PerformClick()
            End Sub
        timer.Start()
        Try
            click()
        Finally
            timer.Stop()
        End Try
        Return said
    End Function

    ''' <summary>Clicks as a user would; a message box that opens meanwhile fails the test.</summary>
    Sub Click(click As Action)
        Assert.Equal("", Answering(click))
    End Sub

End Module
