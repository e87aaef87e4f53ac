Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' The program's resources from My\Resources.resx: the tray icons and the scan sound.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("SyraRix.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property AppIcon() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("AppIcon"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property IconNormal() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("IconNormal"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property IconExclamation() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("IconExclamation"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property IconPause() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("IconPause"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property Scan() As Global.System.IO.Stream
            Get
                Return ResourceManager.GetStream("Scan")
            End Get
        End Property
    End Module
End Namespace
