Imports Activation_Component.RegistrationGlobals

''' <summary>
''' App-specific constants that PublishAppParams copies into the shared activation globals.
''' </summary>
Public Module AppParams

    'This module defines properties that are unique to this app. In addition to the defines, these properties
    ' would include those from the manifest in assemblyinfo.vb, and eula.rtf which cannot be a property
    ' as it opens with the main app.exe and therefore has to be in the app directory.
    ' these properties are used as initialization properties for this app's instance of the
    ' activation engine by instatiating the RegistrationGlobals class. These appparams values
    ' also initialize the updates wizard, although this is not absolutely necessary, it is good
    ' practice to initialize the wizard as some of its content comes from these properties.
    'software division of defines/properties between updateparams in updates wizard, activation_params
    ' in activation_component, and these appparams. We
    ' can consider putting them all into activation_params if we want

    Friend Const aChannel_Version As String = "download.com                    "
    ''' <summary>
    ''' aChannel_Version above keeps its trailing spaces as part of its value.
    ''' </summary>
    Friend Const aProduct_ID As Integer = 501
    Friend Const aProduct_Tag As String = "ZENNENEX"
    Friend Const aProduct_name As String = "Enhanced Windows Backup"
    Friend Const aBetaVersion As Integer = 0
    Friend Const aGUID As String = "{E64A8138-4B9A-44bd-9D52-DAA544FF9DE0}"

    Friend Sub PublishAppParams()
        'get product version from assembly info instad of as a constant as this can get out of date
        ' By exposing the properties here then ceasing the use of the module name as a qualifier
        ' these properties can now be used elsewhere as if they were public properties without any qualifier 6may07

        Dim myassembly As System.Reflection.Assembly = System.Reflection.Assembly.GetEntryAssembly()
        ' The same "Version=" offset is used in Startup, so both version strings stay alike only
        ' while the two expressions match.
        AppVersion = SafeSubstring(myassembly.FullName, myassembly.FullName.IndexOf("Version=") + 8, 8)
        Product_ID = AppParams.aProduct_ID
        Product_tag = AppParams.aProduct_Tag
        Product_name = AppParams.aProduct_name
        BetaVersion = AppParams.aBetaVersion
        Channel_Version = AppParams.aChannel_Version
        OurGuid = AppParams.aGUID
        ' The EULA has to sit in the application directory beside the executable.
        EULA_path = Application.StartupPath & "\EULA.rtf"

    End Sub


End Module
