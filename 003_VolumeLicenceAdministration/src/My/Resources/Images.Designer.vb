Option Strict On
Option Explicit On


Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Class Images
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        Friend Sub New()
            MyBase.New
        End Sub
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManagerInstance() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("", GetType(Images).Assembly)
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Friend Shared ReadOnly Property BitmapResource1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManagerInstance.GetObject("", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BitmapResource2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManagerInstance.GetObject("", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BitmapResource3() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManagerInstance.GetObject("", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BitmapResource4() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManagerInstance.GetObject("", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BitmapResource5() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManagerInstance.GetObject("", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BitmapResource6() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManagerInstance.GetObject("", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BitmapResource7() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManagerInstance.GetObject("", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BitmapResource8() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManagerInstance.GetObject("", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BitmapResource9() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManagerInstance.GetObject("", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BitmapResource10() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManagerInstance.GetObject("", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BitmapResource11() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManagerInstance.GetObject("", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BitmapResource12() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManagerInstance.GetObject("", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BitmapResource13() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManagerInstance.GetObject("", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
    End Class
End Namespace
