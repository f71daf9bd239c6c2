Option Strict On
Option Explicit On


Namespace My.Resources
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '<summary>
        '  Gibt die zwischengespeicherte ResourceManager-Instanz zurück, die von dieser Klasse verwendet wird.
        '</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("PN_AndroidWS_Setup.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '<summary>
        '  Überschreibt die CurrentUICulture-Eigenschaft des aktuellen Threads für alle
        '  Ressourcenzuordnungen, die diese stark typisierte Ressourcenklasse verwenden.
        '</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Zeichenfolge.
        '</summary>
        Friend ReadOnly Property EinfVarFormat() As String
            Get
                Return ResourceManager.GetString("EinfVarFormat", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Ressource vom Typ System.Byte[].
        '</summary>
        Friend ReadOnly Property EntityFramework() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("EntityFramework", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property

        '<summary>
        '  Sucht eine lokalisierte Ressource vom Typ System.Byte[].
        '</summary>
        Friend ReadOnly Property EntityFramework_SqlServer() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("EntityFramework_SqlServer", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Zeichenfolge.
        '</summary>
        Friend ReadOnly Property EntityFramework_SqlServer1() As String
            Get
                Return ResourceManager.GetString("EntityFramework_SqlServer1", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Zeichenfolge.
        '</summary>
        Friend ReadOnly Property EntityFramework1() As String
            Get
                Return ResourceManager.GetString("EntityFramework1", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Zeichenfolge.
        '</summary>
        Friend ReadOnly Property install() As String
            Get
                Return ResourceManager.GetString("install", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Ressource vom Typ System.Byte[].
        '</summary>
        Friend ReadOnly Property InstallUtil() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("InstallUtil", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Ressource vom Typ System.Byte[].
        '</summary>
        Friend ReadOnly Property MySql_Data() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("MySql_Data", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Zeichenfolge.
        '</summary>
        Friend ReadOnly Property MySql_Data1() As String
            Get
                Return ResourceManager.GetString("MySql_Data1", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Ressource vom Typ System.Byte[].
        '</summary>
        Friend ReadOnly Property Newtonsoft_Json() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Newtonsoft_Json", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Zeichenfolge.
        '</summary>
        Friend ReadOnly Property Newtonsoft_Json1() As String
            Get
                Return ResourceManager.GetString("Newtonsoft_Json1", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Ressource vom Typ System.Byte[].
        '</summary>
        Friend ReadOnly Property PN_AndroidTransferClient() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("PN_AndroidTransferClient", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Zeichenfolge.
        '</summary>
        Friend ReadOnly Property PN_AndroidTransferClient_exe() As String
            Get
                Return ResourceManager.GetString("PN_AndroidTransferClient_exe", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Zeichenfolge.
        '</summary>
        Friend ReadOnly Property PN_AndroidTransferClient_exe1() As String
            Get
                Return ResourceManager.GetString("PN_AndroidTransferClient_exe1", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Ressource vom Typ System.Byte[].
        '</summary>
        Friend ReadOnly Property PN_AndroidTransferClient11() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("PN_AndroidTransferClient11", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Zeichenfolge.
        '</summary>
        Friend ReadOnly Property PN_AndroidTransferClient12() As String
            Get
                Return ResourceManager.GetString("PN_AndroidTransferClient12", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Zeichenfolge.
        '</summary>
        Friend ReadOnly Property PN_AndroidTransferClient2() As String
            Get
                Return ResourceManager.GetString("PN_AndroidTransferClient2", resourceCulture)
            End Get
        End Property


        '<summary>
        '  Sucht eine lokalisierte Ressource vom Typ System.Byte[].
        '</summary>
        Friend ReadOnly Property PN_AndroidTransferClient_vshost() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("PN_AndroidTransferClient_vshost", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Zeichenfolge.
        '</summary>
        Friend ReadOnly Property PN_AndroidTransferClient_vshost_exe() As String
            Get
                Return ResourceManager.GetString("PN_AndroidTransferClient_vshost_exe", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Ressource vom Typ System.Byte[].
        '</summary>
        Friend ReadOnly Property PN_AndroidTransferClient_vshost_exe1() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("PN_AndroidTransferClient_vshost_exe1", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Zeichenfolge.
        '</summary>
        Friend ReadOnly Property PN_AndroidTransferClient_vshost_exe11() As String
            Get
                Return ResourceManager.GetString("PN_AndroidTransferClient_vshost_exe11", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Ressource vom Typ System.Byte[].
        '</summary>
        Friend ReadOnly Property PN_AndroidTransferClient_vshost_exe12() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("PN_AndroidTransferClient_vshost_exe12", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Ressource vom Typ System.Byte[].
        '</summary>
        Friend ReadOnly Property PN_AndroidTransferClient_vshost1() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("PN_AndroidTransferClient_vshost1", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Ressource vom Typ System.Byte[].
        '</summary>
        Friend ReadOnly Property PN_AndroidTransferClient1() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("PN_AndroidTransferClient1", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Ressource vom Typ System.Byte[].
        '</summary>
        Friend ReadOnly Property PN_AndroidWS_Service() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("PN_AndroidWS_Service", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Zeichenfolge.
        '</summary>
        Friend ReadOnly Property PN_AndroidWS_Service_exe() As String
            Get
                Return ResourceManager.GetString("PN_AndroidWS_Service_exe", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Ressource vom Typ System.Byte[].
        '</summary>
        Friend ReadOnly Property PN_AndroidWS_Service_Monitor() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("PN_AndroidWS_Service_Monitor", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Zeichenfolge.
        '</summary>
        Friend ReadOnly Property PN_AndroidWS_Service_Monitor_exe() As String
            Get
                Return ResourceManager.GetString("PN_AndroidWS_Service_Monitor_exe", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Ressource vom Typ System.Byte[].
        '</summary>
        Friend ReadOnly Property PN_AndroidWS_Service_Monitor_vshost() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("PN_AndroidWS_Service_Monitor_vshost", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Zeichenfolge.
        '</summary>
        Friend ReadOnly Property PN_AndroidWS_Service_Monitor_vshost_exe() As String
            Get
                Return ResourceManager.GetString("PN_AndroidWS_Service_Monitor_vshost_exe", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Ressource vom Typ System.Byte[].
        '</summary>
        Friend ReadOnly Property PN_AndroidWS_Service_Monitor_vshost_exe1() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("PN_AndroidWS_Service_Monitor_vshost_exe1", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Ressource vom Typ System.Byte[].
        '</summary>
        Friend ReadOnly Property PN_AndroidWS_Service_Monitor1() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("PN_AndroidWS_Service_Monitor1", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Zeichenfolge.
        '</summary>
        Friend ReadOnly Property PN_AndroidWS_Service_Monitor2() As String
            Get
                Return ResourceManager.GetString("PN_AndroidWS_Service_Monitor2", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Ressource vom Typ System.Byte[].
        '</summary>
        Friend ReadOnly Property PN_AndroidWS_Service_StartStop() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("PN_AndroidWS_Service_StartStop", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Ressource vom Typ System.Byte[].
        '</summary>
        Friend ReadOnly Property PN_AndroidWS_Service_vshost() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("PN_AndroidWS_Service_vshost", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Zeichenfolge.
        '</summary>
        Friend ReadOnly Property PN_AndroidWS_Service_vshost_exe() As String
            Get
                Return ResourceManager.GetString("PN_AndroidWS_Service_vshost_exe", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Ressource vom Typ System.Byte[].
        '</summary>
        Friend ReadOnly Property PN_AndroidWS_Service_vshost_exe1() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("PN_AndroidWS_Service_vshost_exe1", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Ressource vom Typ System.Byte[].
        '</summary>
        Friend ReadOnly Property PN_AndroidWS_Service1() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("PN_AndroidWS_Service1", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Zeichenfolge.
        '</summary>
        Friend ReadOnly Property PN_AndroidWS_Service2() As String
            Get
                Return ResourceManager.GetString("PN_AndroidWS_Service2", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Ressource vom Typ System.Byte[].
        '</summary>
        Friend ReadOnly Property SQLite_Interop_dll() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("SQLite_Interop_dll", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Ressource vom Typ System.Byte[].
        '</summary>
        Friend ReadOnly Property SQLite_Interop_dll1() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("SQLite_Interop_dll1", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Zeichenfolge.
        '</summary>
        Friend ReadOnly Property startService() As String
            Get
                Return ResourceManager.GetString("startService", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Ressource vom Typ System.Byte[].
        '</summary>
        Friend ReadOnly Property System_Data_SQLite() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("System_Data_SQLite", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Zeichenfolge.
        '</summary>
        Friend ReadOnly Property System_Data_SQLite_dll() As String
            Get
                Return ResourceManager.GetString("System_Data_SQLite_dll", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Ressource vom Typ System.Byte[].
        '</summary>
        Friend ReadOnly Property System_Data_SQLite_EF6() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("System_Data_SQLite_EF6", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Ressource vom Typ System.Byte[].
        '</summary>
        Friend ReadOnly Property System_Data_SQLite_Linq() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("System_Data_SQLite_Linq", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Zeichenfolge.
        '</summary>
        Friend ReadOnly Property System_Data_SQLite1() As String
            Get
                Return ResourceManager.GetString("System_Data_SQLite1", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Ressource vom Typ System.Byte[].
        '</summary>
        Friend ReadOnly Property UNCAccessWithCredentials() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("UNCAccessWithCredentials", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Ressource vom Typ System.Byte[].
        '</summary>
        Friend ReadOnly Property UNCAccessWithCredentials1() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("UNCAccessWithCredentials1", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Zeichenfolge.
        '</summary>
        Friend ReadOnly Property uninstall() As String
            Get
                Return ResourceManager.GetString("uninstall", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Zeichenfolge.
        '</summary>
        Friend ReadOnly Property PN_AndroidWS_Service_StartStop_exe() As String
            Get
                Return ResourceManager.GetString("PN_AndroidWS_Service_StartStop_exe", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Ressource vom Typ System.Byte[].
        '</summary>
        Friend ReadOnly Property BouncyCastle_Crypto() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("BouncyCastle_Crypto", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Ressource vom Typ System.Byte[].
        '</summary>
        Friend ReadOnly Property Google_Protobuf() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Google_Protobuf", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Ressource vom Typ System.Byte[].
        '</summary>
        Friend ReadOnly Property K4os_Compression_LZ4() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("K4os_Compression_LZ4", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Ressource vom Typ System.Byte[].
        '</summary>
        Friend ReadOnly Property K4os_Compression_LZ4_Streams() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("K4os_Compression_LZ4_Streams", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Ressource vom Typ System.Byte[].
        '</summary>
        Friend ReadOnly Property K4os_Hash_xxHash() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("K4os_Hash_xxHash", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Ressource vom Typ System.Byte[].
        '</summary>
        Friend ReadOnly Property ServiceControl() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("ServiceControl", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Ressource vom Typ System.Byte[].
        '</summary>
        Friend ReadOnly Property System_Buffers() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("System_Buffers", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Ressource vom Typ System.Byte[].
        '</summary>
        Friend ReadOnly Property System_Memory() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("System_Memory", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Ressource vom Typ System.Byte[].
        '</summary>
        Friend ReadOnly Property System_Numerics_Vectors() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("System_Numerics_Vectors", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Ressource vom Typ System.Byte[].
        '</summary>
        Friend ReadOnly Property System_Resources_Extensions() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("System_Resources_Extensions", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Ressource vom Typ System.Byte[].
        '</summary>
        Friend ReadOnly Property System_Runtime_CompilerServices_Unsafe() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("System_Runtime_CompilerServices_Unsafe", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '<summary>
        '  Sucht eine lokalisierte Ressource vom Typ System.Byte[].
        '</summary>
        Friend ReadOnly Property ZstdNet() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("ZstdNet", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
    End Module
End Namespace
