' Stand-in for the host program (AutoCAD's part and no more): opens a drawing as the active document,
' loads the plug-in, then runs the command named on each line of standard input. Not Autodesk's code.
Imports System.Reflection
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime

Public Module Host

    ''' <summary>AcadHost.exe plugin.dll drawing.dwg: QSAVE writes the drawing back, QUIT or the end of
    ''' input ends.</summary>
    Sub Main(args As String())
        Dim plugin As Assembly = Assembly.LoadFrom(args(0))
        Application.DocumentManager.Open(args(1))
        Dim line As String = Console.In.ReadLine()
        While line IsNot Nothing AndAlso Not line.Trim().Equals("QUIT", StringComparison.OrdinalIgnoreCase)
            RunCommand(plugin, line.Trim())
            line = Console.In.ReadLine()
        End While
    End Sub

    ''' <summary>Runs one of the plug-in's commands (case ignored), QSAVE, or says that the stand-in does
    ''' not rebuild that host command; then raises CommandEnded with its name.</summary>
    Public Sub RunCommand(plugin As Assembly, name As String)
        If name = "" Then Return
        Dim doc = Application.DocumentManager.MdiActiveDocument
        Dim command As MethodInfo = plugin.GetTypes().SelectMany(Function(t) t.GetMethods()).FirstOrDefault(
            Function(m) m.GetCustomAttributes(GetType(CommandMethodAttribute), False).Cast(Of CommandMethodAttribute)().Any(
                Function(a) a.GlobalName.Equals(name, StringComparison.OrdinalIgnoreCase)))
        If command IsNot Nothing Then
            command.Invoke(If(command.IsStatic, Nothing, Activator.CreateInstance(command.DeclaringType)), Nothing)
        ElseIf name.Equals("QSAVE", StringComparison.OrdinalIgnoreCase) Then
            doc.Database.SaveAs(doc.Name, DwgVersion.AC1027)
            Console.Out.WriteLine("Gespeichert: " & doc.Name)
        Else
            Console.Out.WriteLine("Befehl " & name & " wird vom Stand-in nicht nachgebildet.")
        End If
        doc.OnCommandEnded(name.ToUpperInvariant())
    End Sub

End Module
