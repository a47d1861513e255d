' Holds the display attributes of one drawing entity as strings, plus a new layer name and a
' delete flag, in a form the BinaryFormatter can persist and a bound UI can watch. Only Layername,
' NewLayerName and Deleteobjects raise PropertyChanged; Color, Linetype, Lineweight and Objecttype
' are auto-properties that notify nobody.
Imports Autodesk.AutoCAD.DatabaseServices

<Serializable()>
Public Class cACADElementInfo
    Implements System.ComponentModel.INotifyPropertyChanged
    Property Color As String
    Property Linetype As String
    Property Lineweight As String
    Property Objecttype As String


    Private m_Layername As String
    Public Property Layername As String
        Get
            Return m_Layername
        End Get
        Set(ByVal value As String)
            m_Layername = value
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Layername"))
        End Set
    End Property
    Private m_NewLayerName As String
    Public Property NewLayerName As String
        Get
            Return m_NewLayerName
        End Get
        Set(ByVal value As String)
            m_NewLayerName = value
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("NewLayerName"))
        End Set
    End Property
    Private m_DeleteObjects As Boolean
    Public Property Deleteobjects As Boolean
        Get
            Return m_DeleteObjects
        End Get
        Set(ByVal value As Boolean)
            m_DeleteObjects = value
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Deleteobjects"))
        End Set
    End Property
    ''' <summary>
    ''' An ObjectId is valid only in the open drawing session, so it is kept out of the stream and
    ''' comes back as the default id after deserialization.
    ''' </summary>
    <NonSerialized()> _
    Private m_ObjectID As ObjectId
    Public Property ObjectID As ObjectId
        Get
            Return m_ObjectID
        End Get
        Set(ByVal value As ObjectId)
            m_ObjectID = value
        End Set
    End Property
    ''' <summary>
    ''' Captures the entity's attributes as text via ToString; CheckElement in the group class
    ''' compares against the same conversions, so both must stay in step.
    ''' </summary>
    Public Sub New(ByVal ent As Entity)
        Me.Layername = ent.Layer
        Me.Color = ent.Color.ToString
        Me.Linetype = ent.Linetype.ToString
        Me.Lineweight = ent.LineWeight.ToString
        ' When ToString yields the full type name, stripping the namespace leaves the short class
        ' name, e.g. "Line".
        Me.Objecttype = ent.ToString.Replace("Autodesk.AutoCAD.DatabaseServices.", "")
        Me.ObjectID = ent.ObjectId
    End Sub
   
    ''' <summary>
    ''' Event handlers are not serializable, so the event's backing field is excluded and a
    ''' deserialized instance starts with no subscribers.
    ''' </summary>
    <NonSerialized()>
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Used by the group's GetAcadElementInfo copy; leaves every field at its default.
    ''' </summary>
    Public Sub New()
    End Sub
End Class
