Option Strict On
Option Explicit On


Namespace My.Resources

    ''' <summary>
    ''' A strongly-typed resource module for looking up the resources in My\Resources.resx.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        ''' <summary>
        ''' Returns the cached ResourceManager instance used by this module.
        ''' </summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("AudioConverter.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        ''' <summary>
        ''' The icon of the main window.
        ''' </summary>
        Friend ReadOnly Property AudioFileIcon() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("AudioFileIcon"), Global.System.Drawing.Icon)
            End Get
        End Property
    End Module
End Namespace
