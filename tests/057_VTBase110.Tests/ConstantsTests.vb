''' <summary>
''' The product names, version and file names the module builds from its parts.
''' </summary>
Public Class ConstantsTests

    <Fact>
    Public Sub NamesAndFilesAreBuiltFromTheMajorVersion()
        ' The full product name, short name and license file all carry the major version 11.0
        ' (VT110), the full version string has four parts, and the Xpress license file carries no
        ' version.
        Assert.Equal(enuReleaseType.PRERELEASE, modGlobalConstants.RELEASETYPE)
        Assert.Equal("VisualTrader 11.0", modGlobalConstants.PRODUCT_NAME_FULL)
        Assert.Equal("VT110", modGlobalConstants.PRODUCT_NAME_FULL_SHORT)
        Assert.Equal("VisualTrader Xpress 11.0", modGlobalConstants.PRODUCT_XPRESS_NAME_FULL)
        Assert.Equal("11.3.47.0", modGlobalConstants.PRODUCT_VERSION_FULL)
        Assert.Equal("VT110.lfi", modGlobalConstants.LICENSE_FILE)
        Assert.Equal("VTX.lfi", modGlobalConstants.LICENSE_FILEX)
        Assert.Equal("Copyright(c) 2015 Fabrikam Trading Corp.", modGlobalConstants.COPYWRITE)
    End Sub

End Class
