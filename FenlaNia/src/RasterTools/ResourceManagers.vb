' The resource managers that tools and commands read named strings from; all read My/Resources.resx.
' Keys differ only in case (glb_Integer, glb_integer), hence IgnoreCase.
Namespace RasterTools
    Friend Module ResourceManagers
        Friend ReadOnly m_Translator As Global.System.Resources.ResourceManager = NewIgnoreCaseTranslator()
        Friend ReadOnly m_LocalizationManager As Global.System.Resources.ResourceManager = m_Translator
        Friend ReadOnly g_resourcemanager As Global.System.Resources.ResourceManager = m_Translator
        Friend ReadOnly pResourceManager As Global.System.Resources.ResourceManager = m_Translator
        Friend ReadOnly g_oRes As Global.System.Resources.ResourceManager = m_Translator

        Private Function NewIgnoreCaseTranslator() As Global.System.Resources.ResourceManager
            Dim pManager As New Global.System.Resources.ResourceManager("My.Resources.Resources", GetType(ResourceManagers).Assembly)
            pManager.IgnoreCase = True
            Return pManager
        End Function
    End Module
End Namespace
