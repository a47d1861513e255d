' Hides entities whose layer is not in a chosen list from the display, while block references stay
' visible. cOverruleXRef registers a private DrawableOverrule for Entity and forwards the layer
' list to it. myDraw runs the normal drawing when the list is Nothing or empty, when the entity's
' layer is listed, or when the entity is a block reference. Construct it, set Layers2HighLight,
' and call myFinalize to unregister it and switch overruling off.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.GraphicsInterface
Imports System.Collections.Specialized
Public Class cOverruleXRef

    Private pOverruleXRefObj As OverruleDraw = Nothing
    ''' <summary>
    ''' Reads and writes the inner overrule's list directly. After myFinalize the inner object is
    ''' Nothing and both accessors fail.
    ''' </summary>
    Public Property Layers2HighLight As System.Collections.Specialized.StringCollection
        Get
            Return pOverruleXRefObj.Layers2HighLight
        End Get
        Set(value As System.Collections.Specialized.StringCollection)
            pOverruleXRefObj.Layers2HighLight = value
        End Set
    End Property
    ''' <summary>
    ''' Konstruktor. Initialisiert das Überlagern
    ''' </summary>
    Friend Sub New()
        Try
            pOverruleXRefObj = New OverruleDraw
            ' Registered for Entity, the overrule is consulted for types derived from it. False
            ' adds it behind any overrules already in the chain rather than at its head.
            Overrule.AddOverrule(RXObject.GetClass(GetType(Entity)), pOverruleXRefObj, False)
        Catch ex As System.Exception
            Throw New System.Exception("Error initializing AN.PLineOverrule", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Meldet die Klasse an AutoCAD ab
    ''' </summary>
    Friend Sub myFinalize()
        Try
            If pOverruleXRefObj IsNot Nothing Then
                ' Background overruling deactivieren, um Exception zu verhindern
                Overrule.RemoveOverrule(RXObject.GetClass(GetType(Entity)), pOverruleXRefObj)
                ' Nun kann alles releast werden
                pOverruleXRefObj.myFinalize()
                pOverruleXRefObj.Dispose()
                pOverruleXRefObj = Nothing
            End If
        Catch ex As System.Exception
            Throw New System.Exception("Error finalizing AN.PLineOverrule", ex)
        End Try
    End Sub

    Private Class OverruleDraw
        Inherits DrawableOverrule

        Public Layers2HighLight As System.Collections.Specialized.StringCollection
        Private Blks2Ignore As System.Collections.Specialized.StringCollection = New System.Collections.Specialized.StringCollection
        Public Sub New()
            ' Overruling aktivieren!!
            Overrule.Overruling = True
            Me.Layers2HighLight = New System.Collections.Specialized.StringCollection()

        End Sub


        Public Sub myFinalize()
            ' Overruling is a global switch, so turning it off here also stops other overrules in
            ' the session.
            Overrule.Overruling = False
        End Sub

        Public Overrides Function WorldDraw(drawable As Drawable, wd As WorldDraw) As Boolean
            Return Me.myDraw(drawable, wd)
        End Function

        Public Overrides Sub ViewportDraw(drawable As Drawable, vd As ViewportDraw)
            'Zeichnen
            myDraw(drawable, vd)
        End Sub

        Private Function myDraw(drawable As Drawable, cd As CommonDraw) As Boolean
            Dim mReturn As Boolean = True
            Try
                Dim mEntity As Entity = TryCast(drawable, Entity)
                ' WorldDraw and ViewportDraw calls share this method, and the run-time type name
                ' decides which base method is called.
                If cd.GetType().Name.EndsWith("WorldDraw") Then
                    Dim wd As WorldDraw = CType(cd, WorldDraw)
                    ' Skipping the base call draws nothing for the entity. Example: with the list
                    ' holding Walls, a line on Doors is skipped, while a line on Walls or any
                    ' block reference is drawn.
                    If ((Me.Layers2HighLight IsNot Nothing) AndAlso (Me.Layers2HighLight.Count <> 0) AndAlso (Me.Layers2HighLight.Contains(mEntity.Layer) = False) AndAlso ((TypeOf (mEntity) Is BlockReference) = False)) Then

                    Else
                        MyBase.WorldDraw(mEntity, wd)
                        Return True
                    End If

                Else
                    Dim vd As ViewportDraw = CType(cd, ViewportDraw)
                    If ((Me.Layers2HighLight IsNot Nothing) AndAlso (Me.Layers2HighLight.Count <> 0) AndAlso (Me.Layers2HighLight.Contains(mEntity.Layer) = False) AndAlso ((TypeOf (mEntity) Is BlockReference) = False)) Then

                    Else
                        MyBase.ViewportDraw(mEntity, vd)
                        Return True
                    End If
                End If
                ' False is returned when nothing was drawn; from WorldDraw this asks for
                ' ViewportDraw, which then applies the same test. An exception is logged and also
                ' yields False.
                mReturn = False
            Catch ex As System.Exception
                Diagnostics.Debug.Print("Exception at AN.PLineVertexDisplay.PLineOverrule.OverruleVertizes.myDraw" & vbCrLf & ex.Message)
                mReturn = False
            End Try
            Return mReturn
        End Function

    End Class

End Class
