Option Strict On
Option Explicit On

Namespace My.Resources
    
    '''<summary>
    '''  localized string class.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  returns cached resourcemanager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("RenteTia.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  overrides the current thread's currentuiculture property for all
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
        '''  looks up a localized resource of type system.drawing.icon similar to (icon).
        '''</summary>
        Friend ReadOnly Property _New() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("_New", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  looks up a localized resource of type system.drawing.icon similar to (icon).
        '''</summary>
        Friend ReadOnly Property Check() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Check", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  looks up a localized resource of type system.drawing.icon similar to (icon).
        '''</summary>
        Friend ReadOnly Property CurrentRow() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("CurrentRow", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  looks up a localized resource of type system.drawing.icon similar to (icon).
        '''</summary>
        Friend ReadOnly Property CurrentRowAndNew() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("CurrentRowAndNew", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  looks up a localized resource of type system.byte() similar to system.byte[].
        '''</summary>
        Friend ReadOnly Property Cursor1() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Cursor1", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  looks up a localized resource of type system.byte() similar to system.byte[].
        '''</summary>
        Friend ReadOnly Property Cursor2() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Cursor2", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  looks up a localized resource of type system.byte() similar to system.byte[].
        '''</summary>
        Friend ReadOnly Property DragMove() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("DragMove", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  looks up a localized resource of type system.drawing.icon similar to (icon).
        '''</summary>
        Friend ReadOnly Property Edit() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Edit", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  looks up a localized resource of type system.drawing.icon similar to (icon).
        '''</summary>
        Friend ReadOnly Property Err() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Err", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  looks up a localized resource of type system.drawing.bitmap.
        '''</summary>
        Friend ReadOnly Property Tool() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Tool", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  looks up a localized resource of type system.drawing.icon similar to (icon).
        '''</summary>
        Friend ReadOnly Property UnCheck() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("UnCheck", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
    End Module
End Namespace
