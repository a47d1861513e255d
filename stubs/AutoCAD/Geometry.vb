' Stand-in for AutoCAD's .NET API, namespaces Geometry and Colors: points, translations and colour
' indices. Not Autodesk's code: only the members that ZalnoVel and the other stand-ins call.
Imports System.Globalization

Namespace Autodesk.AutoCAD.Geometry

    Public Structure Point3d
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public ReadOnly Property Z As Double

        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub

        Public Function TransformBy(transform As Matrix3d) As Point3d
            ' This stub adds only the translation; AutoCAD's TransformBy applies the full matrix,
            ' including rotation and scale.
            Return New Point3d(X + transform.DX, Y + transform.DY, Z + transform.DZ)
        End Function

        ''' <summary>"x,y" or "x,y,z"; throws on anything else.</summary>
        Friend Shared Function Parse(text As String) As Point3d
            Dim v As Double() = text.Split(","c).Select(Function(s) Double.Parse(s, CultureInfo.InvariantCulture)).ToArray()
            If v.Length < 2 OrElse v.Length > 3 Then Throw New FormatException(text)
            Return New Point3d(v(0), v(1), If(v.Length = 3, v(2), 0))
        End Function

        Public Overrides Function ToString() As String
            ' This stub gives x,y,z without the parentheses that AutoCAD's Point3d.ToString puts
            ' around the numbers.
            Return String.Join(",", {X, Y, Z}.Select(Function(v) v.ToString(CultureInfo.InvariantCulture)))
        End Function
    End Structure

    ''' <summary>Translation only.</summary>
    Public Structure Matrix3d
        Friend ReadOnly DX, DY, DZ As Double

        Friend Sub New(dx As Double, dy As Double, dz As Double)
            Me.DX = dx
            Me.DY = dy
            Me.DZ = dz
        End Sub

        Public Function Inverse() As Matrix3d
            Return New Matrix3d(-DX, -DY, -DZ)
        End Function
    End Structure

End Namespace

Namespace Autodesk.AutoCAD.Colors

    Public Enum ColorMethod
        ByLayer = 192
        ByBlock = 193
        ByAci = 195
    End Enum

    ''' <summary>An AutoCAD colour index: 256 is ByLayer, 0 ByBlock.</summary>
    Public Class Color
        Public ReadOnly Property ColorIndex As Short

        Private Sub New(index As Short)
            ColorIndex = index
        End Sub

        Public Shared Function FromColorIndex(colorMethod As ColorMethod, colorIndex As Short) As Color
            Return New Color(If(colorMethod = ColorMethod.ByLayer, 256S, If(colorMethod = ColorMethod.ByBlock, 0S, colorIndex)))
        End Function

        Public Overrides Function ToString() As String
            Return If(ColorIndex = 256, "BYLAYER", If(ColorIndex = 0, "BYBLOCK", ColorIndex.ToString(CultureInfo.InvariantCulture)))
        End Function
    End Class

End Namespace
