Option Strict On
Option Explicit On


Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend Class ResFlag

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend Sub New()
            MyBase.New()
        End Sub

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("ZalneFen.ResFlag", GetType(ResFlag).Assembly)
                    resourceMan = temp
                End If

                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend Shared ReadOnly Property Abruzzi() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Abruzzi", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property
      
        Friend Shared ReadOnly Property Basilicata() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Basilicata", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property
        Friend Shared ReadOnly Property Bolzano() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Bolzano", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property
        Friend Shared ReadOnly Property Calabria() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Calabria", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property
        Friend Shared ReadOnly Property Campania() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Campania", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property
        Friend Shared ReadOnly Property EmiliaRom() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("EmiliaRom", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property
        Friend Shared ReadOnly Property Friuli() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Friuli", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property
        Friend Shared ReadOnly Property Italia() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Italia", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property
        Friend Shared ReadOnly Property Lazio() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Lazio", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property
        Friend Shared ReadOnly Property Liguria() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Liguria", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property
        Friend Shared ReadOnly Property Lombardia() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Lombardia", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property
        Friend Shared ReadOnly Property Marche() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Marche", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property
        Friend Shared ReadOnly Property Molise() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Molise", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property
        Friend Shared ReadOnly Property Piemonte() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Piemonte", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property
        Friend Shared ReadOnly Property Puglie() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Puglie", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property
        Friend Shared ReadOnly Property Sardegna() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Sardegna", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property
        Friend Shared ReadOnly Property Sicilia() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Sicilia", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property
        Friend Shared ReadOnly Property Toscana() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Toscana", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property
        Friend Shared ReadOnly Property Trento() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Trento", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property
        Friend Shared ReadOnly Property Umbria() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Umbria", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property
        Friend Shared ReadOnly Property Valdaosta() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Valdaosta", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property
        Friend Shared ReadOnly Property Veneto() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Veneto", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property
    End Class
End Namespace
