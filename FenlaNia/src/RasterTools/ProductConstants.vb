' Holds the fixed texts the program shows about its identity, licensing and the feature-count
' limits of unregistered use. It also holds three shared values: the license usage object, a flag
' for whether the license check has run, and the data directory path. As module members they are
' shared by every caller in the program.
Namespace RasterTools
Friend Module ProductConstants

    Public Const ProductName As String = "ET Surface"
    Public Const ProductVersion As String = "6.2"
    Public Const SupportedArcGisVersion As String = "10.2"
    Public Const ReleaseDate As String = "28 February 2016"
    ''' <summary>
    ''' Not initialised here, so it stays at its default value until some caller assigns it.
    ''' </summary>
    Public LicenseUsage As ETSCommonApp.ETGuse
    ''' <summary>
    ''' The parts are joined with vbCrLf, so each numbered item sits on its own line. In the
    ''' messages below a doubled vbCrLf leaves a blank line between items.
    ''' </summary>
    Public Const LicenseServerHelpText As String = "1. License Server: - The name of the network computer that runs ET LicenseManager" & vbCrLf & "2. TCP Port - the port on which the License Server accepts incoming connections"
    Public Const NoLicenseServerFoundMessage As String = "Could not find a license server. Possible causes:" & vbCrLf & vbCrLf & "1. Network problem." & vbCrLf & vbCrLf & "2. Check Server name and TCP Port" & vbCrLf & vbCrLf & "3. ET LicenseManager is not running" & vbCrLf & vbCrLf & "Please contact your system administrator!"
    Public Const NoLicenseAvailableMessage As String = "Could not obtain a license. Possible causes:" & vbCrLf & vbCrLf & "1. There is no license available." & vbCrLf & "2. All licenses are checked out" & vbCrLf & "3. The server is not licensed for this application or version." & vbCrLf & vbCrLf & "Please contact your system administrator!"
    Public Const LicenseServerContactMessage As String = "Could not find a license server." & vbCrLf & vbCrLf & "Please contact your system administrator!"
    ''' <summary>
    ''' The four limit messages name 100, 1000 or 300 features only in their text; no limit value is
    ''' defined or checked in this module.
    ''' </summary>
    Public Const Layer100FeatureLimitMessage As String = "The selected layer has more than 100 features!!!" & vbCrLf & "With the unregistered software, this function has a restriction of 100 features in the layer to be processed." & vbCrLf & "The registered product does not have any restrictions. Select Help ==> About for registration information"
    Public Const Layer1000FeatureLimitMessage As String = "The selected layer has more than 1000 features!!!" & vbCrLf & "With the unregistered software, this function has a restriction of 1000 features in the layer to be processed." & vbCrLf & "The registered product does not have any restrictions. Select Help ==> About for registration information"
    Public Const Layers100FeatureLimitMessage As String = "One or more selected layers have more than 100 features!!!" & vbCrLf & "With the unregistered software this function has a restriction of 100 features in the layer to be processed." & vbCrLf & "The registered product does not have any restrictions. Select Help ==> About for registration information"
    Public Const Layer300FeatureLimitMessage As String = "The selected layer has more than 300 features!!!" & vbCrLf & "With the unregistered software this function has a restriction of 300 features in the layer to be processed." & vbCrLf & "The registered product does not have any restrictions. Select Help ==> About for registration information"
    Public Const NotLicensedLimitedOutputMessage As String = "Not Licensed - Limited output!!!"
    Public Const InputLayerSizeLimitMessage As String = "The input layer exceeds the size allowed for the unregistered software!!!"
    Public Const InputDataSizeLimitMessage As String = "The input data exceeds the size allowed for the unregistered software!!! To check the capabilities of the function send sample data to support@vendor.example "
    ''' <summary>
    ''' Starts False on each run of the program; nothing in this module sets it.
    ''' </summary>
    Public IsLicenseChecked As Boolean = False
    ''' <summary>
    ''' Evaluated once, when the module is first used: the application folder from
    ''' My.Application.Info joined to a string from EmbeddedResources, with no separator added here.
    ''' </summary>
    Public DataDirectoryPath As String = My.Application.Info.DirectoryPath & EmbeddedResources.aex(8985)

End Module
End Namespace
