' Stand-in for AutoCAD's .NET API, namespaces Runtime and GraphicsInterface: command attributes and the
' drawing of entities through overrules. Nothing is painted: drawing an entity records its id (see
' Editor.DrawnIds). Not Autodesk's code: only the members that ZalnoVel and the other stand-ins call.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.GraphicsInterface

Namespace Autodesk.AutoCAD.Runtime

    <AttributeUsage(AttributeTargets.Method)>
    Public Class CommandMethodAttribute
        Inherits Attribute

        Public ReadOnly Property GlobalName As String

        Public Sub New(globalName As String)
            Me.GlobalName = globalName
        End Sub
    End Class

    Public Class RXObject
        Implements IDisposable

        Public Shared Function GetClass(type As Type) As RXClass
            Return New RXClass(type)
        End Function

        ''' <summary>
        ''' This stub releases nothing; AutoCAD's Dispose frees the native object behind the
        ''' wrapper.
        ''' </summary>
        Public Overridable Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class RXClass
        Inherits RXObject

        Friend ReadOnly Type As Type

        Friend Sub New(type As Type)
            Me.Type = type
        End Sub
    End Class

    Public Class Overrule
        Inherits RXObject

        Private Shared ReadOnly Registered As New List(Of KeyValuePair(Of Type, Overrule))
        Public Shared Property Overruling As Boolean

        Public Shared Sub AddOverrule(targetClass As RXClass, overrule As Overrule, addAtHead As Boolean)
            Registered.Insert(If(addAtHead, 0, Registered.Count), New KeyValuePair(Of Type, Overrule)(targetClass.Type, overrule))
        End Sub

        Public Shared Sub RemoveOverrule(targetClass As RXClass, overrule As Overrule)
            Registered.RemoveAll(Function(r) r.Key Is targetClass.Type AndAlso r.Value Is overrule)
        End Sub

        ''' <summary>Draws through the first DrawableOverrule registered for the drawable's class while
        ''' overruling is on (ViewportDraw where its WorldDraw returns False), else directly.</summary>
        Friend Shared Sub DrawThrough(drawable As Drawable, cd As CommonDraw)
            Dim found As DrawableOverrule = Registered.Where(Function(r) Overruling AndAlso r.Key.IsInstanceOfType(drawable)).
                Select(Function(r) TryCast(r.Value, DrawableOverrule)).FirstOrDefault(Function(o) o IsNot Nothing)
            If found Is Nothing Then
                drawable.DrawSelf(cd)
            ElseIf Not found.WorldDraw(drawable, New WorldDraw(cd.Drawn)) Then
                found.ViewportDraw(drawable, New ViewportDraw(cd.Drawn))
            End If
        End Sub
    End Class

End Namespace

Namespace Autodesk.AutoCAD.GraphicsInterface

    Public MustInherit Class Drawable
        Inherits Runtime.RXObject

        Friend Overridable Sub DrawSelf(cd As CommonDraw)
        End Sub
    End Class

    Public MustInherit Class CommonDraw
        Friend ReadOnly Drawn As List(Of ObjectId)

        Friend Sub New(drawn As List(Of ObjectId))
            Me.Drawn = drawn
        End Sub
    End Class

    Public Class WorldDraw
        Inherits CommonDraw

        Friend Sub New(drawn As List(Of ObjectId))
            MyBase.New(drawn)
        End Sub

        Public ReadOnly Property Geometry As WorldGeometry
            Get
                Return New WorldGeometry(Me)
            End Get
        End Property
    End Class

    Public Class ViewportDraw
        Inherits CommonDraw

        Friend Sub New(drawn As List(Of ObjectId))
            MyBase.New(drawn)
        End Sub
    End Class

    Public Class WorldGeometry
        Private ReadOnly Owner As CommonDraw

        Friend Sub New(owner As CommonDraw)
            Me.Owner = owner
        End Sub

        Public Function Draw(value As Drawable) As Boolean
            Runtime.Overrule.DrawThrough(value, Owner)
            Return False
        End Function
    End Class

    Public Class DrawableOverrule
        Inherits Runtime.Overrule

        Public Overridable Function WorldDraw(drawable As Drawable, wd As WorldDraw) As Boolean
            drawable.DrawSelf(wd)
            Return True
        End Function

        Public Overridable Sub ViewportDraw(drawable As Drawable, vd As ViewportDraw)
            drawable.DrawSelf(vd)
        End Sub
    End Class

End Namespace
