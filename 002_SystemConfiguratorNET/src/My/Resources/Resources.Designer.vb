Option Strict On
Option Explicit On


Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("SystemConfiguratorNET.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property led_green() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("led_green"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property led_red() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("led_red"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Freccia_trasp_red() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Freccia_trasp_red"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Zoom_out() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Zoom_out"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property zoom_in() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("zoom_in"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
