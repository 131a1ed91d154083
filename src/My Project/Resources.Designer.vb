Option Strict On
Option Explicit On

Namespace My.Resources

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("galvaVo.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property _48x48() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("48x48"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property 병원공지사항등록() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("병원공지사항등록"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
