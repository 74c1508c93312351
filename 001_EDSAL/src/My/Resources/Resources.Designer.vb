Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"),  _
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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("EDSAL.Resources", GetType(Resources).Assembly)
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
        '''  Looks up a localized string similar to The camera driver could not be initialized.
        '''</summary>
        Friend ReadOnly Property InitializeSDKException() As String
            Get
                Return ResourceManager.GetString("InitializeSDKException", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The handler for connected cameras could not be set.
        '''</summary>
        Friend ReadOnly Property SetCameraAddedHandlerException() As String
            Get
                Return ResourceManager.GetString("SetCameraAddedHandlerException", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The camera's device information could not be read.
        '''</summary>
        Friend ReadOnly Property GetDeviceInfoException() As String
            Get
                Return ResourceManager.GetString("GetDeviceInfoException", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to A session with the camera could not be opened.
        '''</summary>
        Friend ReadOnly Property OpenSessionException() As String
            Get
                Return ResourceManager.GetString("OpenSessionException", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The camera could not be initialized.
        '''</summary>
        Friend ReadOnly Property CameraInitializationExceptionBase() As String
            Get
                Return ResourceManager.GetString("CameraInitializationExceptionBase", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The camera driver could not be initialized.
        '''</summary>
        Friend ReadOnly Property SdkInitializationExceptionBase() As String
            Get
                Return ResourceManager.GetString("SdkInitializationExceptionBase", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
