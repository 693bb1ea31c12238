Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Neurotec.Samples.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

    ''' <summary>
    '''   A blank placeholder image.
    ''' </summary>
    Friend ReadOnly Property Help() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("Help", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    ''' <summary>
    '''   A blank placeholder image.
    ''' </summary>
    Friend ReadOnly Property Gears() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("Gears", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    ''' <summary>
    '''   A blank placeholder image.
    ''' </summary>
    Friend ReadOnly Property Play() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("Play", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    ''' <summary>
    '''   A blank placeholder image.
    ''' </summary>
    Friend ReadOnly Property _Stop() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("_Stop", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    End Module
End Namespace
