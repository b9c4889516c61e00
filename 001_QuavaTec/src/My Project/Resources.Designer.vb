Namespace My.Resources

    ''' <summary>The plug-in's named resources (Resources.resx): texts of the dissolve tool.</summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources
        Friend ReadOnly ResourceManager As New Global.System.Resources.ResourceManager("Resources", GetType(Resources).Assembly)

        Friend ReadOnly Property GPHelpFileName() As String = ResourceManager.GetString("GPHelpFileName")
        Friend ReadOnly Property MetaDataGPDissolvePolygons() As String = ResourceManager.GetString("MetaDataGPDissolvePolygons")
        Friend ReadOnly Property GPDissolveFunctioName() As String = ResourceManager.GetString("GPDissolveFunctioName")
        Friend ReadOnly Property GPInputFeatureClass() As String = ResourceManager.GetString("GPInputFeatureClass")
        Friend ReadOnly Property strGPInputFeatureClass() As String = ResourceManager.GetString("strGPInputFeatureClass")
        Friend ReadOnly Property GPOutputFeatureClass() As String = ResourceManager.GetString("GPOutputFeatureClass")
        Friend ReadOnly Property strGPOutputFeatureClass() As String = ResourceManager.GetString("strGPOutputFeatureClass")
        Friend ReadOnly Property RecordSetFieldName() As String = ResourceManager.GetString("RecordSetFieldName")
        Friend ReadOnly Property GPDissolveFields() As String = ResourceManager.GetString("GPDissolveFields")
        Friend ReadOnly Property strGPDissolveFields() As String = ResourceManager.GetString("strGPDissolveFields")
        Friend ReadOnly Property DissolveStatistic() As String = ResourceManager.GetString("DissolveStatistic")
        Friend ReadOnly Property GPDissolveStatistic() As String = ResourceManager.GetString("GPDissolveStatistic")
        Friend ReadOnly Property strGPDissolveStatistics() As String = ResourceManager.GetString("strGPDissolveStatistics")
        Friend ReadOnly Property SumField() As String = ResourceManager.GetString("SumField")
        Friend ReadOnly Property MinField() As String = ResourceManager.GetString("MinField")
        Friend ReadOnly Property MaxField() As String = ResourceManager.GetString("MaxField")
        Friend ReadOnly Property MeanField() As String = ResourceManager.GetString("MeanField")
        Friend ReadOnly Property CountField() As String = ResourceManager.GetString("CountField")
        Friend ReadOnly Property vbSemiColon() As String = ResourceManager.GetString("vbSemiColon")
        Friend ReadOnly Property GPPathReadOnly1() As String = ResourceManager.GetString("GPPathReadOnly1")
        Friend ReadOnly Property GPPathReadOnly2() As String = ResourceManager.GetString("GPPathReadOnly2")
        Friend ReadOnly Property GPPathDoesNotExist2() As String = ResourceManager.GetString("GPPathDoesNotExist2")
        Friend ReadOnly Property OutputIsNotCorrectETRCBCad() As String = ResourceManager.GetString("OutputIsNotCorrectETRCBCad")
        Friend ReadOnly Property GPOutputFileTypeError() As String = ResourceManager.GetString("GPOutputFileTypeError")
        Friend ReadOnly Property GPFileExists() As String = ResourceManager.GetString("GPFileExists")
        Friend ReadOnly Property GPFileExistsError() As String = ResourceManager.GetString("GPFileExistsError")
        Friend ReadOnly Property GPLicenseError() As String = ResourceManager.GetString("GPLicenseError")
        Friend ReadOnly Property GPErrorIn() As String = ResourceManager.GetString("GPErrorIn")
        Friend ReadOnly Property ETSimplifyPolygons() As String = ResourceManager.GetString("ETSimplifyPolygons")
        Friend ReadOnly Property GPFunctionError() As String = ResourceManager.GetString("GPFunctionError")
        Friend ReadOnly Property GPHideStepProgressor() As String = ResourceManager.GetString("GPHideStepProgressor")
        Friend ReadOnly Property GPFunctionFinishedNoError() As String = ResourceManager.GetString("GPFunctionFinishedNoError")
        Friend ReadOnly Property GPEndExecuteError() As String = ResourceManager.GetString("GPEndExecuteError")
    End Module

End Namespace
