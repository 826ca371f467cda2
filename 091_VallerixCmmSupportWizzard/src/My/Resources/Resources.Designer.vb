Namespace My.Resources
    
    '''<summary>
    '''   A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''   Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Vallerix.Cmm.Support.Wizzard.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''   Overrides the current thread's CurrentUICulture property for all
        '''   resource lookups using this strongly typed resource class.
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
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ControllerSettingsWizzard() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ControllerSettingsWizzard", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''   Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property Current_Step() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Current_Step", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''   Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property Position_Ramp() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Position_Ramp", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''   Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property Position_SCurve() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Position_SCurve", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''   Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property Position_SineSweep() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Position_SineSweep", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Sel() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Sel", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TwinDriveX() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TwinDriveX", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TwinDriveY() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TwinDriveY", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''   Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Unsel() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Unsel", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''   Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property Velocity_Trapezoidal() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Velocity_Trapezoidal", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
    End Module
End Namespace
