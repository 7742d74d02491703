Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  Classe di risorse fortemente tipizzata per la ricerca di stringhe localizzate e così via.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Restituisce l'istanza di ResourceManager nella cache utilizzata da questa classe.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager(fk.bd(26687), GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Esegue l'override della proprietà CurrentUICulture del thread corrente per tutte le
        '''  ricerche di risorse eseguite utilizzando questa classe di risorse fortemente tipizzata.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _Erase() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(26697), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AddAccount() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(26736), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AddAccount1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(26751), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AddChartElementMenu() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(26802), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AddChartElementMenu1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(26795), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AddUserToPermissionGroup() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(26848), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AdpDiagramDeleteTable() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(26979), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AdpDiagramDeleteTable1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(27128), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property aggiornamentoDisponibile() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(27156), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property aggiornamentoNegato() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(27149), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property anteprima_di_stampa() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(27169), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Application() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(27209), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AppointmentColorDialog() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(27236), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property apri() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(24779), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property CalculateNow() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(24780), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property CalendarViewZoom() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(24825), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property carattere() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(24814), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property CatalogMergeMergeToExistingPublication() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(24880), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property cerchio() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(24923), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ContactCardCopy() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(24899), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ContactCardPaste() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(24947), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ContactCardSendInstantMessage() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(24928), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ContactDelete() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(24962), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property contattaci() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(24972), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property controllaaggiornamenti() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(25019), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Icon simile a (Icona).
        '''</summary>
        Friend ReadOnly Property CVSOILS() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(25031), resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Icon simile a (Icona).
        '''</summary>
        Friend ReadOnly Property CVSOILS16x16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(25385), resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property DataTypeCalculatedColumn() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(31316), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property DataTypeText() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(31387), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Delete() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(31408), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property DownArrow2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(31403), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property DropCapOptionsDialog() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(31446), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property DropCapOptionsDialog1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(31435), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property email() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(31485), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ExportXmlFile() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(31463), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ExportXmlFile1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(31541), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Faq() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(31524), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property FileExit() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(31605), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property FilePrintPreview() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(31585), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property FileSendMenu() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(29236), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property gdbico__4_() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(29265), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Geostru_online() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(29253), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property globecompassicon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(29327), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property GroupOmsMessageOptions() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(29767), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Help_in_linea() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(29884), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Hints() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(29955), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ImportXmlFile() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(29960), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ImportXmlFile1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(30082), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Informazioni() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(30143), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Informazioni1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(30161), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property LanguageCommands16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(30189), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property linea() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(30243), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Lingua() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(30297), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property logo_geostru_white_155() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(30577), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property NextArrow() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(30621), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property nuovo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(19405), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property open_folder_main() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(19430), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property OpenMainFolder() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(19461), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Pinned() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(19519), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property PreviousArrow() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(19612), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property PrintDialogAccess() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(19673), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Registrazione() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(19663), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Registrazione1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(19705), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ResourcesShare() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(20273), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property rettangolo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(20375), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property salva() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(20353), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SaveBusinessDataCatalogModel() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(20445), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SaveObjectAs() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(16391), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Searchonline() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(16439), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SearchTools() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(16416), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SearchTools1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(16428), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Seleziona() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(16473), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property splash() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(16455), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property splash_programmi() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(17866), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property stampa() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(17943), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Suggerimento___QuickSearchHasIMAddress() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(17962), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SuggestPivot() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(23549), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Supporto_ex_ticket_() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(23626), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TableBackgroundPictureFill() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(23696), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TableBackgroundPictureFill1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(23695), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TableStyleRowHeaders() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(23723), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Unpinned() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(23772), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property UpArrow2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(21440), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Updates() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(11444), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Versione_e_controllo_aggiornamento() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(11433), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Cerca una risorsa localizzata del tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Warning() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(fk.bd(11510), resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
