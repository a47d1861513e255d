' Resolves type names while a stream is deserialized. The two element-info classes are matched by
' short name alone, whatever assembly the stream recorded. Every other type is looked up and
' returned only if it passes the permitted-type check; otherwise a SerializationException stops
' the read.
Imports System.Runtime.Serialization

Public Class acadelementBinder
    Inherits SerializationBinder

    'nessecary for Serialisation of different Classes in different Assemblies
    'The Serialisation and Deserialisaion with the BinaryFormatter was splited in different Assemblies and the fullname of the typr changed, here
    'the classes where mapped to the correct Assemblie

    Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
        ' Matching on Name ignores namespace and assembly, so a stream written when these classes
        ' lived elsewhere still binds here.
        Select Case typeName
            Case GetType(cACADElementInfo).Name
                Return GetType(cACADElementInfo)
            Case GetType(cACADElementInfoGroup).Name
                Return GetType(cACADElementInfoGroup)
            Case Else
                Dim tType As Type = Type.[GetType](typeName)
                ' The bare name resolves only for types this lookup can already find; otherwise
                ' the recorded assembly is appended, and throwOnError False leaves Nothing, which
                ' the check below rejects.
                If tType Is Nothing AndAlso Not String.IsNullOrEmpty(assemblyName) Then
                    tType = Type.[GetType](typeName & ", " & assemblyName, False)
                End If
                If Not IsPermittedType(tType) Then
                    Throw New SerializationException("Type not permitted: " & typeName)
                End If
                Return tType
        End Select
    End Function

    ''' <summary>
    ''' Recurses through array element types and List(Of T) arguments, so cACADElementInfo() and
    ''' List(Of String) pass while List(Of Object) or an unresolved Nothing fail.
    ''' </summary>
    Private Shared Function IsPermittedType(ByVal t As Type) As Boolean
        If t Is Nothing Then Return False
        If t.IsArray Then Return IsPermittedType(t.GetElementType())
        If t.IsPrimitive OrElse t Is GetType(String) OrElse t Is GetType(Decimal) OrElse t Is GetType(DateTime) Then Return True
        If t Is GetType(cACADElementInfo) OrElse t Is GetType(cACADElementInfoGroup) Then Return True
        If t Is GetType(System.Collections.ArrayList) Then Return True
        If t.IsGenericType AndAlso t.GetGenericTypeDefinition() Is GetType(System.Collections.Generic.List(Of )) Then
            For Each tArg As Type In t.GetGenericArguments()
                If Not IsPermittedType(tArg) Then Return False
            Next
            Return True
        End If
        Return False
    End Function
End Class
