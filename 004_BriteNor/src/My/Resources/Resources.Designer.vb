Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("BriteNor.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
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
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property _7zip() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("_7zip", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Abrir fuente....
        '''</summary>
        Friend ReadOnly Property Categoria_AbrirFuente() As String
            Get
                Return ResourceManager.GetString("Categoria_AbrirFuente", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Acerca de....
        '''</summary>
        Friend ReadOnly Property Categoria_Acerca() As String
            Get
                Return ResourceManager.GetString("Categoria_Acerca", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Ayuda.
        '''</summary>
        Friend ReadOnly Property Categoria_Ayuda() As String
            Get
                Return ResourceManager.GetString("Categoria_Ayuda", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Opciones...:.
        '''</summary>
        Friend ReadOnly Property Categoria_Opciones() As String
            Get
                Return ResourceManager.GetString("Categoria_Opciones", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property MaterialIcons_Regular() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("MaterialIcons_Regular", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Atajos MPV.
        '''</summary>
        Friend ReadOnly Property MPV_HOTKEYS() As String
            Get
                Return ResourceManager.GetString("MPV_HOTKEYS", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Aplicación.
        '''</summary>
        Friend ReadOnly Property Opciones_Aplicacion() As String
            Get
                Return ResourceManager.GetString("Opciones_Aplicacion", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Livestreamer.
        '''</summary>
        Friend ReadOnly Property Opciones_Livestreamer() As String
            Get
                Return ResourceManager.GetString("Opciones_Livestreamer", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to MPV.
        '''</summary>
        Friend ReadOnly Property Opciones_MPV() As String
            Get
                Return ResourceManager.GetString("Opciones_MPV", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property PELLAREL_CONSOLE_KILLER() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("PELLAREL_CONSOLE_KILLER", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Atajos del reproductor..
        '''</summary>
        Friend ReadOnly Property PELLAREL_HOTKEYS() As String
            Get
                Return ResourceManager.GetString("PELLAREL_HOTKEYS", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property PELLAREL_PLUGIN_UPDATER() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("PELLAREL_PLUGIN_UPDATER", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property PELLAREL_PLUGINS_PARSER() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("PELLAREL_PLUGINS_PARSER", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
    End Module
End Namespace
