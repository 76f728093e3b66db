Namespace My.Resources

    'Strongly typed access to the strings of My\Resources.resx.
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then resourceMan = New Global.System.Resources.ResourceManager("PelvaVel.Resources", GetType(Resources).Assembly)
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property AutoUpdateFilterCantLoadFromFile() As String
            Get
                Return ResourceManager.GetString("AutoUpdateFilterCantLoadFromFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AutoUpdateLayoutCantLoadFromFile() As String
            Get
                Return ResourceManager.GetString("AutoUpdateLayoutCantLoadFromFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CnnTestNotSuccess() As String
            Get
                Return ResourceManager.GetString("CnnTestNotSuccess", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CnnTestSuccess() As String
            Get
                Return ResourceManager.GetString("CnnTestSuccess", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DefaultTitle() As String
            Get
                Return ResourceManager.GetString("DefaultTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EXCEmptyFileNotFound() As String
            Get
                Return ResourceManager.GetString("EXCEmptyFileNotFound", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EXCFileWithThisDatabaseNameExist() As String
            Get
                Return ResourceManager.GetString("EXCFileWithThisDatabaseNameExist", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EXCNewConnectionHasProblem() As String
            Get
                Return ResourceManager.GetString("EXCNewConnectionHasProblem", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrInUpdateFilter() As String
            Get
                Return ResourceManager.GetString("ErrInUpdateFilter", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrInUpdateLayouts() As String
            Get
                Return ResourceManager.GetString("ErrInUpdateLayouts", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrMSGNoAvailableConnection() As String
            Get
                Return ResourceManager.GetString("ErrMSGNoAvailableConnection", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrMsgDefaultConnectionStrCantRemove() As String
            Get
                Return ResourceManager.GetString("ErrMsgDefaultConnectionStrCantRemove", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoValidCnnSelectCnnStr() As String
            Get
                Return ResourceManager.GetString("NoValidCnnSelectCnnStr", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RestoreAsk() As String
            Get
                Return ResourceManager.GetString("RestoreAsk", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SuccecfulAction() As String
            Get
                Return ResourceManager.GetString("SuccecfulAction", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UpdateGridFilterssComplete() As String
            Get
                Return ResourceManager.GetString("UpdateGridFilterssComplete", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UpdateGridLayoutsComplete() As String
            Get
                Return ResourceManager.GetString("UpdateGridLayoutsComplete", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UpdatePrintLayoutsComplete() As String
            Get
                Return ResourceManager.GetString("UpdatePrintLayoutsComplete", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
