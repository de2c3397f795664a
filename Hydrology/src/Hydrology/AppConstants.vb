' Holds the module's fixed constants, a loaded flag, lookup tables filled from embedded-resource
' strings, and the licence and debug queries. The label tables and ProductTitle are built when the
' module initialises, each entry fetched by integer key through EmbeddedResources.fa. Each ETR_
' routine forwards to its gi or Refresh counterpart, and every query here gives the refusing
' answer (0, False or a cleared table) whatever is passed in.
Imports ETSCommonApp

Namespace Hydrology
Module AppConstants
    Public Const ProductName As String = "Terra Surface"
    Public Const VersionNumber As String = "6.2"
    Public Const ReleaseDate As String = "28 February 2016"


    Public IsLoaded As Boolean = False
    Friend ProductTitle As String = EmbeddedResources.fa(15617)
    Public LicenseUse As ETGuse
    ''' <summary>
    ''' The upper bound of 20 gives 21 integers (indices 0 to 20), the same count as each label
    ''' table below.
    ''' </summary>
    Friend IndexTableA(20) As Integer
    ''' <summary>
    ''' The upper bound of 10 gives 11 slots, and RefreshIndexTable zeroes every one of them.
    ''' </summary>
    Friend IndexTableB(10) As Integer
    Friend CodeMap As Dictionary(Of Integer, Integer)
    ''' <summary>
    ''' Twenty-one entries fetched by numeric key. Some keys repeat, for example 15650 and 15662, so
    ''' those positions share the same text.
    ''' </summary>
    Friend LabelTableA() As String = {EmbeddedResources.fa(15650), EmbeddedResources.fa(15653), EmbeddedResources.fa(15656), _
                                      EmbeddedResources.fa(15653), EmbeddedResources.fa(15659), EmbeddedResources.fa(15662), _
                                      EmbeddedResources.fa(15665), EmbeddedResources.fa(15662), EmbeddedResources.fa(15668), _
                                      EmbeddedResources.fa(15662), EmbeddedResources.fa(15650), EmbeddedResources.fa(15671), _
                                      EmbeddedResources.fa(15650), EmbeddedResources.fa(15674), EmbeddedResources.fa(15677), _
                                      EmbeddedResources.fa(15662), EmbeddedResources.fa(15650), EmbeddedResources.fa(15674), _
                                      EmbeddedResources.fa(15671), EmbeddedResources.fa(15680), EmbeddedResources.fa(15662)}
    ''' <summary>
    ''' Also twenty-one entries, built at module initialisation like LabelTableA.
    ''' </summary>
    Friend LabelTableB() As String = {EmbeddedResources.fa(15683), EmbeddedResources.fa(15665), EmbeddedResources.fa(15686), _
                                      EmbeddedResources.fa(15689), EmbeddedResources.fa(15692), EmbeddedResources.fa(15653), _
                                      EmbeddedResources.fa(15695), EmbeddedResources.fa(15698), EmbeddedResources.fa(15680), _
                                      EmbeddedResources.fa(15701), EmbeddedResources.fa(15704), EmbeddedResources.fa(15665), _
                                      EmbeddedResources.fa(15692), EmbeddedResources.fa(15707), EmbeddedResources.fa(15710), _
                                      EmbeddedResources.fa(15650), EmbeddedResources.fa(15713), EmbeddedResources.fa(15674), _
                                      EmbeddedResources.fa(15716), EmbeddedResources.fa(15680), EmbeddedResources.fa(15719)}

    ''' <summary>
    ''' Reloads IndexTableB from the licence key. No key exists, so every entry reads 0 and the
    ''' callers' sum test (2 * B(5) + B(2) + B(9) = 10) refuses.
    ''' </summary>
    Public Sub RefreshIndexTable()
        ' Array.Clear zeroes all entries in place without reallocating, so any caller holding this
        ' array sees the zeros.
        Array.Clear(IndexTableB, 0, IndexTableB.Length)
    End Sub
    Public Sub ETR_FileListSetup()
        ' Forwards to RefreshIndexTable, so its only effect is zeroing IndexTableB.
        RefreshIndexTable()
    End Sub

    ''' <summary>
    ''' The licence state: 0, unlicensed, since no key exists.
    ''' </summary>
    Public Function giGetLicenseState() As Integer
        Return 0
    End Function
    Public Function ETR_GetFileList() As Integer
        ' Forwards to giGetLicenseState, so callers always receive 0.
        Return giGetLicenseState()
    End Function

    ''' <summary>
    ''' Whether a licence state is licensed. Without a key no state is, so this refuses.
    ''' </summary>
    Public Function giCheckLicense(ByVal iState As Integer) As Boolean
        Return False
    End Function
    Public Function ETR_CheckList(ByVal iState As Integer) As Boolean
        ' iState is passed through but not examined, so the result is False for every state.
        Return giCheckLicense(iState)
    End Function

    ''' <summary>
    ''' Developer mode is never on in a release build.
    ''' </summary>
    Public Function GetDebugFlag() As Integer
        Return 0
    End Function
    Public Function IsDebuggingActivated(ByVal iFlag As Integer) As Boolean
        ' The flag argument is not examined, and the result is False for every input.
        Return False
    End Function
End Module
End Namespace
