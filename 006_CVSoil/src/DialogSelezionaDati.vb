' Lets the user pick, for each non-summary borehole, which layers' measurements of one parameter
' to combine. The constructor builds one input panel of checkboxes per borehole. It pre-checks
' layers whose ID is in the given list and stores each layer's trimmed measurement array in a
' collection keyed by layer ID. Confirming walks the checkboxes, joins the arrays of checked
' layers into Valori and records their IDs; the caller reads both properties after the dialog
' closes.
Imports C1.Win.Themes
Imports Geostru.Translation
Imports C1.Win.InputPanel
Public Class DialogSelezionaDati
  Private _zona As ClassZona
  Private _Valori() As Single
  Private _nomeTipoParametro As ClassEnumType.EnumNomeParametro
  Private _ip() As C1InputPanel
  Private _IDRiep As List(Of Integer)
  Private _nomeEffettivoParametro As String
  ''' <summary>
  ''' Maps a layer ID, which is also its checkbox name, to that layer's measurement array; it is
  ''' filled in the constructor and read on confirm.
  ''' </summary>
  Private Container As Collection

  Private Sub C1Button1_Click(sender As Object, e As EventArgs) Handles C1Button1.Click
    Dim n As Integer = 0
    ' Index 0 stays 0 and the loop appends from index 1, so one checked layer with {2.5, 3.0}
    ' yields {0, 2.5, 3.0}.
    ReDim _Valori(0)
    Dim Valore As C1.Win.InputPanel.InputCheckBox
    ' A new list replaces the one passed to the constructor, so only the IDs checked now are
    ' returned.
    _IDRiep = New List(Of Integer)
    Try
      For Each ip As C1InputPanel In _ip
        For N1 As Integer = 0 To ip.Items.Count - 1
          ' The exact type test skips the group header items.
          If ip.Items(N1).GetType() Is GetType(C1.Win.InputPanel.InputCheckBox) Then
            Valore = ip.Items(N1)
            If Valore.Checked Then
              If Container.Contains(Valore.Name) Then
                Dim myVal() As Single = Container(Valore.Name)
                n = _Valori.Length
                'aggiungiamo agli id che riepilogano in easy, anche gli ID degli strati selezionati in hard
                _IDRiep.Add(CInt(Valore.Name))
                For N2 As Integer = 0 To UBound(myVal)
                  ReDim Preserve _Valori(n)
                  _Valori(n) = myVal(N2)
                  n += 1
                Next
              End If

            End If
          End If
        Next
      Next
    Catch myEx As Exception
      ' Any failure leaves only the single zero element, yet the dialog still closes with OK.
      ReDim _Valori(0)
    End Try
    Me.DialogResult = Windows.Forms.DialogResult.OK
    Me.Close()
  End Sub
  Private Sub C1Button2_Click(sender As Object, e As EventArgs) Handles C1Button2.Click
    Me.DialogResult = Windows.Forms.DialogResult.Cancel
    Me.Close()
  End Sub
  Private Sub DialogSelezionaDati_Load(sender As Object, e As EventArgs) Handles Me.Load
    ClassTranslate.Translate().translateControls(Me.Controls)
  End Sub

  Public Sub New(ByVal Zona As ClassZona, ByVal NomeTipoParametro As ClassEnumType.EnumNomeParametro, ByVal IDRiepilogo As List(Of Integer), ByVal NomeEffettivoParametro As String)

    ' This call is required by the designer.
    InitializeComponent()
    ' Add any initialization after the InitializeComponent() call.
    _nomeTipoParametro = NomeTipoParametro
    _IDRiep = IDRiepilogo
    ReDim _ip(0)
    _zona = Zona
    Dim n As Integer = 0
    Dim Strat As ClassStrato
    _nomeEffettivoParametro = NomeEffettivoParametro
    Dim col As Integer
    Container = New Collection
    col = 0
    Dim larghezza As Integer = 230
    For Each Sond As ClassSondaggio In _zona.Sondaggi
      If Not Sond.IsRiepilogo Then
        col += 1
        ReDim Preserve _ip(n)
        _ip(n) = New C1.Win.InputPanel.C1InputPanel

        _ip(n).BorderThickness = 1
        _ip(n).Height = FlowLayoutPanel1.Height - 10
        _ip(n).Width = larghezza
        Dim groupHeader As New InputGroupHeader
        groupHeader.Text = Sond.Nome
        _ip(n).Items.Add(groupHeader)

        Dim Misure() As Single
        ReDim Misure(0)
        ' Starts at 1, so the layer at index 0 gets no checkbox; the number in the label is this
        ' index.
        For S As Integer = 1 To Sond.Stratigrafia.Count - 1
          Dim InputPItem As New InputCheckBox
          Strat = Sond.Stratigrafia(S)

          Dim Nome As String = ""
          Nome = RSC.GetString("StratoN") & S.ToString
          If Strat.Nome.Length > 0 Then Nome = Nome & " - " & Strat.Nome
          Misure = CType(Strat.getParametro(_nomeTipoParametro, _nomeEffettivoParametro).Misure.Clone, Single())
          'eliminiamo le ultime due posizioni poichè c'è un valore in più fittizio, quello di top e uno silente che ha solo
          'lo scopo del layer vaildate dello strato
          For mq As Integer = 0 To Misure.Length - 2
            Misure(mq) = Misure(mq + 1)
          Next
          ' Shifting left and then shrinking by one drops only the first element, so {t, a, b}
          ' becomes {a, b}.
          ReDim Preserve Misure(Misure.Length - 2)
          InputPItem.Name = Strat.ID
          InputPItem.Text = Nome
          ' Pre-checks layers that are already in the summary ID list.
          If IDRiepilogo.Where(Function(id) id = Strat.ID).Select(Function(id) id).Count > 0 Then InputPItem.Checked = True
          _ip(n).Items.Add(InputPItem)
          ' Collection keys are strings, so the ID is stored as text, matching the checkbox name
          ' looked up on confirm.
          Container.Add(Misure, Strat.ID)
        Next
        FlowLayoutPanel1.Controls.Add(_ip(n))
        n += 1
      End If
    Next
    ' The width fits up to four 230-pixel panels plus a margin, so three boreholes give 730; with
    ' one panel the form keeps its designer width.
    If col > 4 Then col = 4
    If col >= 2 Then Me.Width = col * larghezza + 40
  End Sub
  Public ReadOnly Property Valori() As Single()
    Get
      ' Nothing until the dialog has been confirmed.
      Return _Valori
    End Get
  End Property
  Public ReadOnly Property IDStratiInRiepilogo() As List(Of Integer)
    Get
      ' After cancel this is still the list given to the constructor.
      Return _IDRiep
    End Get
  End Property
End Class
