' The stream raster tool's resources, read as ETS_Resources.My.Resources from My/Resources.resx.
Namespace ETS_Resources.My
    Friend Module Resources
        Friend ReadOnly Property ETS_BuildErrorMessage() As String
            Get
                Return Global.My.Resources.Resources.ResourceManager.GetString("ETS_BuildErrorMessage")
            End Get
        End Property
        Friend ReadOnly Property ETS_ExecuteExceptionError() As String
            Get
                Return Global.My.Resources.Resources.ResourceManager.GetString("ETS_ExecuteExceptionError")
            End Get
        End Property
        Friend ReadOnly Property ETS_GPMESSAGEHEAD() As String
            Get
                Return Global.My.Resources.Resources.ResourceManager.GetString("ETS_GPMESSAGEHEAD")
            End Get
        End Property
        Friend ReadOnly Property IXLABEXArcGIS_10() As String
            Get
                Return Global.My.Resources.Resources.ResourceManager.GetString("IXLABEXArcGIS_10")
            End Get
        End Property
        Friend ReadOnly Property IXLABEXCheckInputRasterDataset() As String
            Get
                Return Global.My.Resources.Resources.ResourceManager.GetString("IXLABEXCheckInputRasterDataset")
            End Get
        End Property
        Friend ReadOnly Property IXLABEXCheckStreamRasterErrorCellSize() As String
            Get
                Return Global.My.Resources.Resources.ResourceManager.GetString("IXLABEXCheckStreamRasterErrorCellSize")
            End Get
        End Property
        Friend ReadOnly Property IXLABEXCheckStreamRasterErrorFov() As String
            Get
                Return Global.My.Resources.Resources.ResourceManager.GetString("IXLABEXCheckStreamRasterErrorFov")
            End Get
        End Property
        Friend ReadOnly Property IXLABEXCreateStreamRaster() As String
            Get
                Return Global.My.Resources.Resources.ResourceManager.GetString("IXLABEXCreateStreamRaster")
            End Get
        End Property
        Friend ReadOnly Property IXLABEXCreateStreamRasterDone() As String
            Get
                Return Global.My.Resources.Resources.ResourceManager.GetString("IXLABEXCreateStreamRasterDone")
            End Get
        End Property
        Friend ReadOnly Property IXLABEXCreateStreamRasterErrorCreatingOutput() As String
            Get
                Return Global.My.Resources.Resources.ResourceManager.GetString("IXLABEXCreateStreamRasterErrorCreatingOutput")
            End Get
        End Property
        Friend ReadOnly Property IXLABEXCreateStreamRasterMWIDTH_displayname() As String
            Get
                Return Global.My.Resources.Resources.ResourceManager.GetString("IXLABEXCreateStreamRasterMWIDTH_displayname")
            End Get
        End Property
        Friend ReadOnly Property IXLABEXCreateStreamRasterMWIDTH_name() As String
            Get
                Return Global.My.Resources.Resources.ResourceManager.GetString("IXLABEXCreateStreamRasterMWIDTH_name")
            End Get
        End Property
        Friend ReadOnly Property IXLABEXCreateStreamRasterMetadata() As String
            Get
                Return Global.My.Resources.Resources.ResourceManager.GetString("IXLABEXCreateStreamRasterMetadata")
            End Get
        End Property
        Friend ReadOnly Property IXLABEXCreateStreamRasterName() As String
            Get
                Return Global.My.Resources.Resources.ResourceManager.GetString("IXLABEXCreateStreamRasterName")
            End Get
        End Property
        Friend ReadOnly Property IXLABEXCreateStreamRasterRUN() As String
            Get
                Return Global.My.Resources.Resources.ResourceManager.GetString("IXLABEXCreateStreamRasterRUN")
            End Get
        End Property
        Friend ReadOnly Property IXLABEXCreateStreamRasterSTRASTER_displayname() As String
            Get
                Return Global.My.Resources.Resources.ResourceManager.GetString("IXLABEXCreateStreamRasterSTRASTER_displayname")
            End Get
        End Property
        Friend ReadOnly Property IXLABEXCreateStreamRasterSTRASTER_name() As String
            Get
                Return Global.My.Resources.Resources.ResourceManager.GetString("IXLABEXCreateStreamRasterSTRASTER_name")
            End Get
        End Property
        Friend ReadOnly Property IXLABEXMessageIsExist() As String
            Get
                Return Global.My.Resources.Resources.ResourceManager.GetString("IXLABEXMessageIsExist")
            End Get
        End Property
        Friend ReadOnly Property IXLABEXMessageIsExistAndCheckOverWriteOption() As String
            Get
                Return Global.My.Resources.Resources.ResourceManager.GetString("IXLABEXMessageIsExistAndCheckOverWriteOption")
            End Get
        End Property
        Friend ReadOnly Property IXLABEXNoExtentError() As String
            Get
                Return Global.My.Resources.Resources.ResourceManager.GetString("IXLABEXNoExtentError")
            End Get
        End Property
        Friend ReadOnly Property IXLABEXPathFileText() As String
            Get
                Return Global.My.Resources.Resources.ResourceManager.GetString("IXLABEXPathFileText")
            End Get
        End Property
        Friend ReadOnly Property IXLABEXPleaseSendErrorFile() As String
            Get
                Return Global.My.Resources.Resources.ResourceManager.GetString("IXLABEXPleaseSendErrorFile")
            End Get
        End Property
        Friend ReadOnly Property IXLABEXResultName() As String
            Get
                Return Global.My.Resources.Resources.ResourceManager.GetString("IXLABEXResultName")
            End Get
        End Property
        Friend ReadOnly Property IXLABEXResultParameterName() As String
            Get
                Return Global.My.Resources.Resources.ResourceManager.GetString("IXLABEXResultParameterName")
            End Get
        End Property
    End Module
End Namespace
