Partial Public Class ClassEnumType

    ''' <summary>
    ''' Tipo di nodo dell'albero del progetto: dice come leggere ClassNodeTag.Obj.
    ''' </summary>
    Public Enum EnumNodeType
        Zona
        Sondaggio
        SondaggioRiepilogo
        DatiGenerali
        Stratigrafia
    End Enum

End Class
