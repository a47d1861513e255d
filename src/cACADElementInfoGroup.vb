''' <summary>
''' Describes a group of element infos under one set of attributes, keeping the members in Elements
''' while inheriting the attributes and change notification. GenNewLayerName fills NewLayerName from
''' a template by replacing the five placeholders in turn, so "%LAYERNAME%-%OBJECTTYPE%" with layer
''' "Walls" and type "Line" gives "Walls-Line", and PropertyChanged fires on each of the six
''' assignments. GetAcadElementInfo copies attributes, new name and delete flag into a plain
''' cACADElementInfo without Elements or ObjectID. CheckElement tests an entity with the same string
''' conversions the base constructor uses.
''' </summary>
<Serializable()>
Public Class cACADElementInfoGroup
    Inherits cACADElementInfo

    Property Elements As cACADElementInfo()

    Public Sub New(tlayerName As String, tcolor As String, tlineType As String, tlineWeight As String, tobjectType As String, tinfos As cACADElementInfo())
        Me.Layername = tlayerName
        Me.Color = tcolor
        Me.Linetype = tlineType
        Me.Objecttype = tobjectType
        Me.Lineweight = tlineWeight
        Me.Elements = tinfos
    End Sub
    Public Sub GenNewLayerName(ByVal NameCode As String)

        NewLayerName = NameCode
        NewLayerName = NewLayerName.Replace("%LAYERNAME%", Layername)
        NewLayerName = NewLayerName.Replace("%LINETYPE%", Linetype)
        NewLayerName = NewLayerName.Replace("%OBJECTTYPE%", Objecttype)
        NewLayerName = NewLayerName.Replace("%LINEWEIGHT%", Lineweight)
        NewLayerName = NewLayerName.Replace("%COLOR%", Color)
    End Sub
    Public ReadOnly Property GetAcadElementInfo As cACADElementInfo
        Get
            Dim tRetOBJ As New cACADElementInfo
            tRetOBJ.Layername = Me.Layername
            tRetOBJ.NewLayerName = Me.NewLayerName
            tRetOBJ.Linetype = Me.Linetype
            tRetOBJ.Lineweight = Me.Lineweight
            tRetOBJ.Objecttype = Me.Objecttype
            tRetOBJ.Color = Me.Color
            tRetOBJ.Deleteobjects = Me.Deleteobjects
            Return tRetOBJ
        End Get
    End Property
    Public Function CheckElement(ent As Autodesk.AutoCAD.DatabaseServices.Entity) As Boolean
        Return Me.Layername = ent.Layer AndAlso Me.Color = ent.Color.ToString AndAlso Me.Linetype = ent.Linetype.ToString AndAlso Me.Lineweight = ent.LineWeight.ToString AndAlso Me.Objecttype = ent.ToString.Replace("Autodesk.AutoCAD.DatabaseServices.", "")
    End Function
End Class
