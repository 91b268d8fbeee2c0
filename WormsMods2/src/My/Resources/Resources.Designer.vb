Option Strict On
Option Explicit On

Namespace My.Resources
    
    '''<summary>
    '''  Clase de recurso fuertemente tipado, para buscar cadenas traducidas, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Devuelve la instancia de ResourceManager almacenada en caché utilizada por esta clase.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("WormsMods2.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Reemplaza la propiedad CurrentUICulture del subproceso actual para todas las
        '''  búsquedas de recursos mediante esta clase de recurso fuertemente tipado.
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
        '''  Busca una cadena traducida similar a Autor.
        '''</summary>
        Friend ReadOnly Property Author() As String
            Get
                Return ResourceManager.GetString("Author", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CantApplySchemeNotify() As String
            Get
                Return ResourceManager.GetString("CantApplySchemeNotify", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a No se puede enviar el esquema.
        '''</summary>
        Friend ReadOnly Property CantPostScheme() As String
            Get
                Return ResourceManager.GetString("CantPostScheme", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Cruz() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Cruz", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property DefaultImage() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DefaultImage", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Se ha producido un error durante la descarga. Inténtelo de nuevo.
        '''</summary>
        Friend ReadOnly Property DownloadError() As String
            Get
                Return ResourceManager.GetString("DownloadError", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Debe escoger un nombre para su esquema.
        '''</summary>
        Friend ReadOnly Property EmptySchemeName() As String
            Get
                Return ResourceManager.GetString("EmptySchemeName", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a El esquema no es válido.
        '''</summary>
        Friend ReadOnly Property EmptySchemeNotify() As String
            Get
                Return ResourceManager.GetString("EmptySchemeNotify", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property HelpHtml() As String
            Get
                Return ResourceManager.GetString("HelpHtml", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Se ha producido un error y alguno o todos los mods no se han cargado.
        '''</summary>
        Friend ReadOnly Property ModsLoadedError() As String
            Get
                Return ResourceManager.GetString("ModsLoadedError", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a El esquema se ha cargado con éxito.
        '''</summary>
        Friend ReadOnly Property ModsLoadedSuccessfully() As String
            Get
                Return ResourceManager.GetString("ModsLoadedSuccessfully", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a El juego debe estar cerrado antes de pulsar en Aplicar.
        '''</summary>
        Friend ReadOnly Property MustCloseWorms() As String
            Get
                Return ResourceManager.GetString("MustCloseWorms", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Esquemas online.
        '''</summary>
        Friend ReadOnly Property OnlineSchemes() As String
            Get
                Return ResourceManager.GetString("OnlineSchemes", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a El código del esquema no debe estar vacío.
        '''</summary>
        Friend ReadOnly Property SchemeCodeEmpty() As String
            Get
                Return ResourceManager.GetString("SchemeCodeEmpty", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Debe escoger otro nombre para su esquema.
        '''</summary>
        Friend ReadOnly Property SchemeNameAlreadyExists() As String
            Get
                Return ResourceManager.GetString("SchemeNameAlreadyExists", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Debe escoger un nombre para su esquema.
        '''</summary>
        Friend ReadOnly Property SchemeNameRequest() As String
            Get
                Return ResourceManager.GetString("SchemeNameRequest", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a El esquema es válido, pero contiene mods online que no estan disponibles para esta versión de Worms Mods 2. Oprime en &apos;SÍ&apos; para cargar una versión ligeramente modificada del esquema (Se recomienda). Oprime en &apos;NO&apos; para detener el proceso.
        '''</summary>
        Friend ReadOnly Property SchemeNotValidNotify() As String
            Get
                Return ResourceManager.GetString("SchemeNotValidNotify", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Actualizaciones disponibles.
        '''</summary>
        Friend ReadOnly Property UpdatesAvailable() As String
            Get
                Return ResourceManager.GetString("UpdatesAvailable", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
