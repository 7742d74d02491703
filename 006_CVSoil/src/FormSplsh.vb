''' <summary>
''' A splash window that shows the application's product name on labels with transparent backgrounds
''' and closes when the mouse is pressed on the form. InfoProgress only keeps its string in a field,
''' and nothing here copies it to a label.
''' </summary>
Public Class FormSplsh
    Private _LabelInfo As String

    Public Property InfoProgress As String
        Get
            Return _LabelInfo
        End Get
        Set(value As String)
            _LabelInfo = value
        End Set
    End Property

    Public Sub New()

        InitializeComponent()

        Me.LabelProductName.Text = Application.ProductName
        Me.LabelProductName.BackColor = Color.Transparent
        Me.LabelInfoGen.BackColor = Color.Transparent

    End Sub

    Private Sub FormSplsh_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        Me.Close()
    End Sub

    Private Sub FormSplsh_Disposed(sender As Object, e As System.EventArgs)
    End Sub

    Private Sub FormSplsh_Load(sender As Object, e As System.EventArgs) Handles Me.Load


    End Sub

End Class
