Option Strict On
Option Explicit On


Namespace My.Resources
    
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private _resMgr As Global.System.Resources.ResourceManager

        Private _resCulture As Global.System.Globalization.CultureInfo

        '<summary>
        '  Returns the cached ResourceManager instance used by this class.
        '</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(_resMgr, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Softlock.Resources", GetType(Resources).Assembly)
                    _resMgr = temp
                End If
                Return _resMgr
            End Get
        End Property

        '<summary>
        '  Overrides the current thread's CurrentUICulture property for all
        '  resource lookups using this strongly typed resource class.
        '</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return _resCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                _resCulture = value
            End Set
        End Property

        '<summary>
        '  Looks up a localized string similar to Softlock.
        '</summary>
        Friend ReadOnly Property DeviceID() As String
            Get
                Return ResourceManager.GetString("DeviceID", _resCulture)
            End Get
        End Property
    End Module
End Namespace
