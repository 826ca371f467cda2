''' <summary>
''' The other partial part of this class supplies the synchronized Default instance.
''' </summary>
Public NotInheritable Class ServiceSettings

    ''' <summary>
    ''' Stored per user; until a value is saved, the text "0, 0" is converted to a Point at the
    ''' origin.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0, 0")> _
    Public Property Location() As Global.System.Drawing.Point
        Get
            ' The indexer returns Object, so CType converts it back to a Point; the key must match
            ' the property name exactly.
            Return CType(Me("Location"), Global.System.Drawing.Point)
        End Get
        Set(ByVal value As Global.System.Drawing.Point)
            Me("Location") = value
        End Set
    End Property

    ''' <summary>
    ''' The default text "903, 399" becomes a Size 903 wide and 399 high.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("903, 399")> _
    Public Property Size() As Global.System.Drawing.Size
        Get
            Return CType(Me("Size"), Global.System.Drawing.Size)
        End Get
        Set(ByVal value As Global.System.Drawing.Size)
            Me("Size") = value
        End Set
    End Property

    ''' <summary>
    ''' The default text "Normal" is read as the FormWindowState member of that name.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("Normal")> _
    Public Property WindowState() As Global.System.Windows.Forms.FormWindowState
        Get
            ' CType turns the boxed value back into the enum.
            Return CType(Me("WindowState"), Global.System.Windows.Forms.FormWindowState)
        End Get
        Set(ByVal value As Global.System.Windows.Forms.FormWindowState)
            Me("WindowState") = value
        End Set
    End Property

End Class
