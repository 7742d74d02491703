''' <summary>
''' Pairs any object with an EnumNodeType value. The constructor sets both, and Obj and NodeType can
''' replace either later; nothing checks that the object matches the stated node type.
''' </summary>
Public Class ClassNodeTag

    Public Sub New(obj As Object, nodetype As EnumNodeType)
        _Obj = obj
        _NodeType = nodetype
    End Sub

    Dim _Obj As Object

    Public Property Obj As Object
        Get
            Return _Obj
        End Get
        Set(value As Object)
            _Obj = value
        End Set
    End Property

    Dim _NodeType As EnumNodeType

    Public Property NodeType As EnumNodeType
        Get
            Return _NodeType
        End Get
        Set(value As EnumNodeType)
            _NodeType = value
        End Set
    End Property

End Class
