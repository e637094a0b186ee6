Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>The plug-in's strings (Resources.resx).</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("DbValPlugin.Resources", GetType(Resources).Assembly)
                End If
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

        Friend ReadOnly Property strAccessDatabases() As String
            Get
                Return ResourceManager.GetString("strAccessDatabases", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strAccessFilename() As String
            Get
                Return ResourceManager.GetString("strAccessFilename", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strAllFiles() As String
            Get
                Return ResourceManager.GetString("strAllFiles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strCancelSave() As String
            Get
                Return ResourceManager.GetString("strCancelSave", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strCannotExtractTableName() As String
            Get
                Return ResourceManager.GetString("strCannotExtractTableName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strDataSourceName() As String
            Get
                Return ResourceManager.GetString("strDataSourceName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strDatabaseColumn() As String
            Get
                Return ResourceManager.GetString("strDatabaseColumn", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strDatabaseConnectionError() As String
            Get
                Return ResourceManager.GetString("strDatabaseConnectionError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strDatabaseValidation() As String
            Get
                Return ResourceManager.GetString("strDatabaseValidation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strIndexFieldMultiplyMatched() As String
            Get
                Return ResourceManager.GetString("strIndexFieldMultiplyMatched", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strIndexFieldNotFound() As String
            Get
                Return ResourceManager.GetString("strIndexFieldNotFound", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strInvalidDatabaseCharacters() As String
            Get
                Return ResourceManager.GetString("strInvalidDatabaseCharacters", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strLookupFailure() As String
            Get
                Return ResourceManager.GetString("strLookupFailure", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strMissingColumn() As String
            Get
                Return ResourceManager.GetString("strMissingColumn", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strMissingIndexField() As String
            Get
                Return ResourceManager.GetString("strMissingIndexField", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strMissingSetupIndexField() As String
            Get
                Return ResourceManager.GetString("strMissingSetupIndexField", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strMultipleMatch() As String
            Get
                Return ResourceManager.GetString("strMultipleMatch", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strNameRequired() As String
            Get
                Return ResourceManager.GetString("strNameRequired", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strNoAccessConnection() As String
            Get
                Return ResourceManager.GetString("strNoAccessConnection", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strNoMatch() As String
            Get
                Return ResourceManager.GetString("strNoMatch", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strNoODBCConnection() As String
            Get
                Return ResourceManager.GetString("strNoODBCConnection", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strOkToChangeDb() As String
            Get
                Return ResourceManager.GetString("strOkToChangeDb", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strPleaseWait() As String
            Get
                Return ResourceManager.GetString("strPleaseWait", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strSelectIndexField() As String
            Get
                Return ResourceManager.GetString("strSelectIndexField", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strSelectMatchColumn() As String
            Get
                Return ResourceManager.GetString("strSelectMatchColumn", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strSelectTable() As String
            Get
                Return ResourceManager.GetString("strSelectTable", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strUnableToConnect() As String
            Get
                Return ResourceManager.GetString("strUnableToConnect", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strUserCancel() As String
            Get
                Return ResourceManager.GetString("strUserCancel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strUsername() As String
            Get
                Return ResourceManager.GetString("strUsername", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strWorkgroupFiles() As String
            Get
                Return ResourceManager.GetString("strWorkgroupFiles", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
