' Pairs a display name with an arbitrary tag object, and ToString returns that name.
' CheckParametro builds the pair from an enum value: the name comes from ClassEnumType.GetName and
' the tag is the enum's integer value.
Namespace MyCheck

Public Class ClassCheck

    Friend Nome As String
    Friend Tag As Object

    Public Sub New(ByVal Nome As String, ByVal Tag As Object)
        Me.Nome = Nome
        Me.Tag = Tag
    End Sub

    ''' <summary>
    ''' The Integer is stored boxed in Tag, the same as with the Object overload.
    ''' </summary>
    Public Sub New(ByVal Nome As String, ByVal Tag As Integer)
        Me.Nome = Nome
        Me.Tag = Tag
    End Sub

    Public Overrides Function ToString() As String
        Return Nome
    End Function
End Class

Public Class CheckParametro : Inherits ClassCheck

    Public Sub New(ByVal Tipo As ClassEnumType.EnumNomeParametro)
        MyBase.New(ClassEnumType.GetName(Tipo), CInt(Tipo))
    End Sub

    Public Sub New(ByVal Name As String, ByVal ID As Integer)
        MyBase.New(Name, ID)
    End Sub
    Public Overrides Function ToString() As String
        Return MyBase.ToString
    End Function
End Class
End Namespace
