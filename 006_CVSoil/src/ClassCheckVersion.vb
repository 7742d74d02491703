' Checks for a newer program version by asking the licence activation object for update data and
' copying it into fields that read-only properties expose. CheckUpdates runs the check inline and
' raises Complete at once, unless an earlier CheckAsyncUpdates call has set the async flag. The
' async path runs DoInternetCheckUpdate on a BackgroundWorker and reports through RiportaRisultato
' when the worker finishes. Errors are not thrown; they are appended to a shared message that
' Errore returns.
Imports System.ComponentModel
Imports System.Threading.Thread
Public Class ClassCheckVersion
	Implements ICheckVersion

	''' <summary>
	''' Starts empty in the constructor and only grows, since each caught exception message is
	''' appended after a newline and nothing here clears it.
	''' </summary>
	Private _errore As String
	Private _aggiornabile As Boolean
	Private _versioneAggiornamento As String
	Private _urlDownload As String
	''' <summary>
	''' Only RiportaRisultato sets this, so it turns True after an asynchronous check reports, not
	''' after the synchronous path of CheckUpdates.
	''' </summary>
	Private _isInizialized As Boolean = False
	Private _AggiornamentoScadeIl As DateTime
	Private _idSoftware As Integer
	Private _versioneAttuale As String
	Private _isAsync As Boolean
	Private _licenzaGPA_WP As GeostruLicenseWP.Class_WPActivation

	''' <summary>
	''' Formato delle informazioni sul programma
	''' </summary>
	Private Structure InfoProgram
		Dim ID As Integer
		Dim Nome As String
		Dim DataAgg As String
		Dim V1_Major As Integer
		Dim V2_Minor As Integer
		Dim V3_Build As Integer
		Dim V4_Revision As Integer
		Dim URL As String
		Dim URLFullDownload As String
	End Structure

	Private Delegate Sub AsyncMethodCaller()
	Public Delegate Sub CompleteDelegate(sender As Object, e As CheckVersionEventArgs)

	''' <summary>
	''' Completamento
	''' </summary>
	Private Event Complete As ICheckVersion.CompleteHandler Implements ICheckVersion.complete
	Private _completato As CompleteDelegate


	Public Sub New(ByRef LicenzaGPA_WP As GeostruLicenseWP.Class_WPActivation, ByVal versioneAttuale As String)
		' The flag ends False, so a new instance checks synchronously until CheckAsyncUpdates is
		' called.
		_isAsync = True
		_errore = ""
		_idSoftware = 0
		_versioneAttuale = versioneAttuale
		_licenzaGPA_WP = LicenzaGPA_WP
		_isAsync = False
	End Sub

	''' <summary>
	''' Verifica sincrona
	''' </summary>
	Public Sub CheckUpdates()
		If _isAsync = True Then
			Dim BW As BackgroundWorker
			BW = New BackgroundWorker()

			AddHandler BW.DoWork, Sub(sender, e) DoInternetCheckUpdate()
			AddHandler BW.RunWorkerCompleted, Sub(sender, e) RiportaRisultato()
			BW.RunWorkerAsync()
		Else
			DoInternetCheckUpdate()
			' Raised on the caller's thread; if the check failed, the arguments carry whatever
			' values an earlier check left.
			RaiseEvent Complete(Me, New CheckVersionEventArgs(_aggiornabile, _versioneAggiornamento, _urlDownload, _AggiornamentoScadeIl))
		End If
	End Sub

	''' <summary>
	''' Verifica asincrona
	''' </summary>
	Public Sub CheckAsyncUpdates() Implements ICheckVersion.CheckAsyncUpdates

		' Never reset, so later CheckUpdates calls also take the background path.
		_isAsync = True

		Dim BW As BackgroundWorker
		BW = New BackgroundWorker()

		AddHandler BW.DoWork, Sub(sender, e) DoInternetCheckUpdate()
		AddHandler BW.RunWorkerCompleted, Sub(sender, e) RiportaRisultato()
		BW.RunWorkerAsync()

	End Sub

	''' <summary>
	''' Riporta il risultato richiamando il delegate/event
	''' </summary>
	Private Sub RiportaRisultato()

		_isInizialized = True

		Try
			' Exceptions from Complete handlers are caught here and added to _errore.
			RaiseEvent Complete(Me, New CheckVersionEventArgs(_aggiornabile, _versioneAggiornamento, _urlDownload, _AggiornamentoScadeIl))

		Catch ex As Exception
			If _errore.Length > 0 Then
				_errore &= Environment.NewLine
			End If
			_errore &= ex.Message
		End Try
	End Sub

	Private Function DoInternetCheckUpdate() As Boolean
		Try
			' If this call throws, none of the fields below change; a throw from a later read
			' leaves only the fields after it unchanged.
			_licenzaGPA_WP.CheckUpdates()
			_aggiornabile = False
			_aggiornabile = _licenzaGPA_WP.UpdateAvailable
			_versioneAggiornamento = _licenzaGPA_WP.UpdateVersion
			_urlDownload = _licenzaGPA_WP.UpdateLinkExe
			_AggiornamentoScadeIl = _licenzaGPA_WP.ExpirationForuser
			Return _aggiornabile
		Catch ex As Exception
			If _errore.Length > 0 Then
				_errore &= Environment.NewLine
			End If
			_errore &= ex.Message
		End Try
		' Reached only after an exception; both callers ignore the return value and read the
		' fields instead.
		Return False
	End Function


	''' <summary>
	''' Informazione di aggiornameto disponibile
	''' </summary>
	Public ReadOnly Property Aggiornabile() As Boolean
		Get
			Return _aggiornabile
		End Get
	End Property

	''' <summary>
	''' Versione dell'aggiornameto
	''' </summary>
	Public ReadOnly Property VersioneAggiornmento() As String
		Get
			Return _versioneAggiornamento
		End Get
	End Property

	Public ReadOnly Property UrlDownload() As String
		Get
			Return _urlDownload
		End Get
	End Property

	''' <summary>
	''' Ottiene il valore dell'ultima verifica effettuata
	''' </summary>
	Public ReadOnly Property IsInizialized() As Boolean Implements ICheckVersion.IsInizialized
		Get
			Return _isInizialized
		End Get
	End Property

	''' <summary>
	''' Verifica asincrona
	''' </summary>
	Public ReadOnly Property IsAsync() As Boolean
		Get
			Return _isAsync
		End Get
	End Property

	''' <value>Ottiene la data di scadenza dell'aggiornamento</value>
	Public ReadOnly Property AggiornamentoScadeIl() As DateTime
		Get
			Return _AggiornamentoScadeIl
		End Get
	End Property

	Public ReadOnly Property Errore() As String
		Get
			Return _errore
		End Get
	End Property

End Class
