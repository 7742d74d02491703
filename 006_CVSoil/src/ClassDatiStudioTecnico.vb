' Holds a block of text fields and a logo kept as a byte array, and the whole object is
' binary-serializable. setImage turns an image into BinaryFormatter bytes stored in Logo, and
' getImage rebuilds it through a binder that accepts only the Bitmap type. Clone and Equals both
' serialize the entire object. Clone round-trips it through memory to get an independent copy.
' Equals compares the two serialized byte streams, so every serialized field, including the Logo
' bytes, takes part in the comparison.
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
<Serializable()> _
Public Class ClassDatiStudioTecnico : Implements System.ICloneable

    Public DatiIntestazione As String = ""
    Public Via As String = ""
    Public Comune As String = ""
    Public Provincia As String = ""
    Public CAP As String = ""                    ' ***CAP_STD
    Public TelefonoFisso As String = ""
    Public TelefonoCellulatre As String = ""
    Public Fax As String = ""                    ' ***FAX_STD
    Public email As String = ""
    Public CodiceFiscale As String = ""
    Public PartitaIva As String = ""
    Public Logo As Byte() = Nothing              ' ***LOGO
    Public WEB As String

    ''' <summary>
    ''' getImage uses this binder, so only a serialized System.Drawing.Bitmap comes back. Any other
    ''' type name throws a SerializationException that carries that name.
    ''' </summary>
    Private NotInheritable Class ImageBinder : Inherits Runtime.Serialization.SerializationBinder
        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            If typeName = GetType(System.Drawing.Bitmap).FullName Then Return GetType(System.Drawing.Bitmap)
            Throw New Runtime.Serialization.SerializationException(typeName)
        End Function
    End Class

    ''' <summary>
    ''' A Nothing image clears Logo. An image whose type is not Bitmap can still be stored here, but
    ''' getImage will reject it.
    ''' </summary>
    Public Sub setImage(ByVal Img As System.Drawing.Image)

        If Img Is Nothing Then
            Me.Logo = Nothing
            Exit Sub
        End If

        Dim formatter As New BinaryFormatter
        Dim stream As New MemoryStream
        formatter.Serialize(stream, Img)
        Me.Logo = stream.ToArray
        formatter = Nothing
        stream = Nothing

    End Sub

    Public Function getImage() As System.Drawing.Image

        getImage = Nothing
        ' Returns Nothing when no logo bytes are stored.
        If Me.Logo Is Nothing Then Exit Function

        'converte il Byte() in Stream
        Dim stream As New MemoryStream(Me.Logo)

        Dim formatter As New BinaryFormatter
        formatter.Binder = New ImageBinder
        getImage = CType(formatter.Deserialize(stream), System.Drawing.Image)

    End Function

    Public Function Clone() As Object Implements ICloneable.Clone
        Using ms As New MemoryStream()
            ' The Clone streaming context lets serialization-aware members know that a copy is
            ' being made.
            Dim f As New BinaryFormatter( _
                Nothing, _
                New Runtime.Serialization.StreamingContext( _
                    Runtime.Serialization.StreamingContextStates.Clone))
            f.Serialize(ms, Me)
            ' Rewinding is required because Serialize leaves the position at the end, where
            ' Deserialize would find no data.
            ms.Seek(0, SeekOrigin.Begin)
            Return f.Deserialize(ms)
        End Using
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        'Se l'oggetto verificato è nullo esce
        If obj Is Nothing OrElse Not Me.[GetType]().Equals(obj.[GetType]()) Then
            Return False
        Else


            ' Converte obj e i suoi membri
            Dim p As ClassDatiStudioTecnico = DirectCast(obj, ClassDatiStudioTecnico)

            'Mette gli oggetti in array di byte
            Dim f As New BinaryFormatter
            Dim stream1 As New MemoryStream
            Dim stream2 As New MemoryStream

            f.Serialize(stream1, Me)
            f.Serialize(stream2, p)

            Dim byt1() As Byte = stream1.ToArray
            Dim byt2() As Byte = stream2.ToArray

            'Confronto gli array
            If UBound(byt1) <> UBound(byt2) Then
                Return False
            Else

                Dim fine As Boolean = True
                For i As Integer = 0 To UBound(byt1)
                    ' The loop stops at the first differing byte.
                    If byt1(i) <> byt2(i) Then fine = False : Exit For
                Next

                Equals = fine

            End If

        End If

    End Function

End Class
