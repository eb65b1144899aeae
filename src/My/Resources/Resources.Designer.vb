Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")>  _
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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("SELDATO.Resources", GetType(Resources).Assembly)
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
        
        Friend ReadOnly Property Adapter() As String
            Get
                Return ResourceManager.GetString("Adapter", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property bExit() As String
            Get
                Return ResourceManager.GetString("bExit", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property bOffline() As String
            Get
                Return ResourceManager.GetString("bOffline", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CTRL() As String
            Get
                Return ResourceManager.GetString("CTRL", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property dbAssNumb() As String
            Get
                Return ResourceManager.GetString("dbAssNumb", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DBConn() As String
            Get
                Return ResourceManager.GetString("DBConn", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property dbCount() As String
            Get
                Return ResourceManager.GetString("dbCount", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property dbDescription() As String
            Get
                Return ResourceManager.GetString("dbDescription", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property dbFileData() As String
            Get
                Return ResourceManager.GetString("dbFileData", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property dbFileSize() As String
            Get
                Return ResourceManager.GetString("dbFileSize", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property dbId() As String
            Get
                Return ResourceManager.GetString("dbId", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property dbKey() As String
            Get
                Return ResourceManager.GetString("dbKey", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property dbUsed() As String
            Get
                Return ResourceManager.GetString("dbUsed", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property seldato() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("seldato", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Folder() As String
            Get
                Return ResourceManager.GetString("Folder", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IP() As String
            Get
                Return ResourceManager.GetString("IP", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Lang() As String
            Get
                Return ResourceManager.GetString("Lang", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property lstDload() As String
            Get
                Return ResourceManager.GetString("lstDload", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property lstErase() As String
            Get
                Return ResourceManager.GetString("lstErase", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property lstErr() As String
            Get
                Return ResourceManager.GetString("lstErr", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property lstOk() As String
            Get
                Return ResourceManager.GetString("lstOk", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property lstRdFinger() As String
            Get
                Return ResourceManager.GetString("lstRdFinger", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property lstRstEcu() As String
            Get
                Return ResourceManager.GetString("lstRstEcu", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property lstSetCode() As String
            Get
                Return ResourceManager.GetString("lstSetCode", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property lstSetDiagMode() As String
            Get
                Return ResourceManager.GetString("lstSetDiagMode", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property lstSetTrData() As String
            Get
                Return ResourceManager.GetString("lstSetTrData", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property lstSetUpload() As String
            Get
                Return ResourceManager.GetString("lstSetUpload", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property lstTransEx() As String
            Get
                Return ResourceManager.GetString("lstTransEx", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property lstTrData() As String
            Get
                Return ResourceManager.GetString("lstTrData", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property lstUpdOk() As String
            Get
                Return ResourceManager.GetString("lstUpdOk", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property lstVerData() As String
            Get
                Return ResourceManager.GetString("lstVerData", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property lstWrFinger() As String
            Get
                Return ResourceManager.GetString("lstWrFinger", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property mIndex() As String
            Get
                Return ResourceManager.GetString("mIndex", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property mPass() As String
            Get
                Return ResourceManager.GetString("mPass", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property mRepair() As String
            Get
                Return ResourceManager.GetString("mRepair", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msgAdNoDet() As String
            Get
                Return ResourceManager.GetString("msgAdNoDet", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msgConInt() As String
            Get
                Return ResourceManager.GetString("msgConInt", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msgDBErr() As String
            Get
                Return ResourceManager.GetString("msgDBErr", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msgECUConn() As String
            Get
                Return ResourceManager.GetString("msgECUConn", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msgECUdmg() As String
            Get
                Return ResourceManager.GetString("msgECUdmg", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msgErr() As String
            Get
                Return ResourceManager.GetString("msgErr", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msgErrConn() As String
            Get
                Return ResourceManager.GetString("msgErrConn", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msgErrNamePass() As String
            Get
                Return ResourceManager.GetString("msgErrNamePass", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msgInternetErr() As String
            Get
                Return ResourceManager.GetString("msgInternetErr", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msgIUN() As String
            Get
                Return ResourceManager.GetString("msgIUN", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msgNoRespond() As String
            Get
                Return ResourceManager.GetString("msgNoRespond", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msgPassErr() As String
            Get
                Return ResourceManager.GetString("msgPassErr", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msgPI() As String
            Get
                Return ResourceManager.GetString("msgPI", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msgReflash() As String
            Get
                Return ResourceManager.GetString("msgReflash", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msgTestCon() As String
            Get
                Return ResourceManager.GetString("msgTestCon", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msgVehNoDet() As String
            Get
                Return ResourceManager.GetString("msgVehNoDet", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property mStore() As String
            Get
                Return ResourceManager.GetString("mStore", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property mTime() As String
            Get
                Return ResourceManager.GetString("mTime", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property mUnkn() As String
            Get
                Return ResourceManager.GetString("mUnkn", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property mUser() As String
            Get
                Return ResourceManager.GetString("mUser", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Registry() As String
            Get
                Return ResourceManager.GetString("Registry", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Screen() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Screen", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property sqlCreateTableFlash() As String
            Get
                Return ResourceManager.GetString("sqlCreateTableFlash", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property sqlINSflashfiles() As String
            Get
                Return ResourceManager.GetString("sqlINSflashfiles", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property sqlSELAll() As String
            Get
                Return ResourceManager.GetString("sqlSELAll", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property sqlSELCarousel() As String
            Get
                Return ResourceManager.GetString("sqlSELCarousel", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property sqlSELDescr() As String
            Get
                Return ResourceManager.GetString("sqlSELDescr", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property sqlSELflash() As String
            Get
                Return ResourceManager.GetString("sqlSELflash", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property sqlSelIdCountUsed() As String
            Get
                Return ResourceManager.GetString("sqlSelIdCountUsed", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property sqlUPDCount() As String
            Get
                Return ResourceManager.GetString("sqlUPDCount", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property sqlUPDflashfiles() As String
            Get
                Return ResourceManager.GetString("sqlUPDflashfiles", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property sqlUPDus() As String
            Get
                Return ResourceManager.GetString("sqlUPDus", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property sqlUPDUsed() As String
            Get
                Return ResourceManager.GetString("sqlUPDUsed", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property strCon() As String
            Get
                Return ResourceManager.GetString("strCon", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Type_0() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Type_0", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Type_1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Type_1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Type_2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Type_2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Type_3() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Type_3", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Type_4() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Type_4", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property WiFiIP() As String
            Get
                Return ResourceManager.GetString("WiFiIP", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
