' Plain holder for one entity's short type name, object id, layer name and id, optional block name
' and a layer-frozen flag, with pass-through properties and no validation or notification.
Imports Autodesk.AutoCAD.DatabaseServices
Public Class cEntityInfo
    Private _layername As String
    Private _layerID As ObjectId
    Private _objectType As String
    Private _objectID As ObjectId
    Private _blockname As String
    ''' <summary>
    ''' Defaults to False; neither constructor sets it, only the property does.
    ''' </summary>
    Private _layerFrozen As Boolean
    Public Property ObjectType() As String
        Get
            Return _objectType
        End Get
        Set(ByVal value As String)
            _objectType = value
        End Set
    End Property
    Public Property LayerID() As ObjectId
        Get
            Return _layerID
        End Get
        Set(ByVal value As ObjectId)
            _layerID = value
        End Set
    End Property
    Public Property Layername() As String
        Get
            Return _layername
        End Get
        Set(ByVal value As String)
            _layername = value
        End Set
    End Property
    Public Property ObjectID() As ObjectId
        Get
            Return _objectID
        End Get
        Set(ByVal value As ObjectId)
            _objectID = value
        End Set
    End Property
    Public Property Blockname() As String
        Get
            Return _blockname
        End Get
        Set(ByVal value As String)
            _blockname = value
        End Set
    End Property
    Public Property LayerFrozen As Boolean
        Get
            Return _layerFrozen
        End Get
        Set(ByVal value As Boolean)
            _layerFrozen = value
        End Set
    End Property
    ''' <summary>
    ''' Strips the DatabaseServices namespace from the type name, as the element-info classes do, so
    ''' "Autodesk.AutoCAD.DatabaseServices.Circle" becomes "Circle"; Blockname stays Nothing. A
    ''' Nothing type name throws at Replace.
    ''' </summary>
    Public Sub New(ByVal tObjectType As String, ByVal tObjectID As ObjectId, ByVal tLayername As String, ByVal tLayerID As ObjectId)
        _objectType = tObjectType.Replace("Autodesk.AutoCAD.DatabaseServices.", "")
        _objectID = tObjectID
        _layername = tLayername
        _layerID = tLayerID
       
    End Sub
    ''' <summary>
    ''' Same as the four-argument form plus the block name; only the LayerFrozen property is left at
    ''' its default.
    ''' </summary>
    Public Sub New(ByVal tObjectType As String, ByVal tObjectID As ObjectId, ByVal tLayername As String, ByVal tLayerID As ObjectId, ByVal tBlockname As String)
        _objectType = tObjectType.Replace("Autodesk.AutoCAD.DatabaseServices.", "")
        _objectID = tObjectID
        _layername = tLayername
        _layerID = tLayerID
        _blockname = tBlockname
    End Sub
End Class
