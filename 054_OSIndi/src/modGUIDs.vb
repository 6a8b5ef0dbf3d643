''' <summary>
''' Holds fixed identifier strings for the assembly and for a set of indicator, calculation and
''' security classes, each written as a 36-character hyphenated GUID without braces. As Friend
''' constants, the values are visible only inside this assembly and are substituted as literals
''' wherever they are referenced, so the module has no state and no call order.
''' </summary>
Module modGUIDs
    ''' <summary>
    ''' Single identifier for the assembly as a whole, separate from the per-class pairs below.
    ''' </summary>
    Friend Const ASSEMBLY_GUID As String = "16FCEE28-FB3D-461D-BD5F-539E0B3B2B3A"

    ' Indicator GUIDS
    Friend Const CNSIndicatorMainClassId As String = "9F00CA5F-BC82-4ECA-B6EC-11E9672BF45C"
    Friend Const CNSIndicatorMainInterfaceId As String = "0902A6F8-452B-4F36-BD6E-7CE6CA8DDA84"

    Friend Const CIndicatorLibClassId As String = "D966DD26-38E3-4D61-8E27-70D4A757AE0D"
    Friend Const CIndicatorLibInterfaceId As String = "E85A5CA4-10C8-42A3-8F78-78F9CA284FCB"
    Friend Const CCalc_DPCOTDataClassId As String = "42FABBDA-F7F1-4DB7-BB9F-AB34B773FD24"
    Friend Const CCalc_DPCOTDataInterfaceId As String = "FF04E05A-E3A7-4E36-B051-5BC4BFB931C5"
    Friend Const CCalc_DPMedianClassId As String = "40E3E25F-C399-463A-8F7E-319B227A6412"
    Friend Const CCalc_DPMedianInterfaceId As String = "30892667-866B-493E-9A97-AFBA58167CC6"
    Friend Const CCalc_DPSWLevelsClassId As String = "78BE5093-2698-4A70-BAD3-76F9AE141684"
    Friend Const CCalc_DPSWLevelsInterfaceId As String = "E3FDB5A4-C230-4A58-9200-F96BCE241D94"
    Friend Const CCalc_DPTrendLinesClassId As String = "883ADE0F-7C65-4904-8DD4-4A4AAFAF69C5"
    Friend Const CCalc_DPTrendLinesInterfaceId As String = "C39EA8F3-E7FA-4D74-9E9B-2ECBF27F86F0"

    Friend Const CCalc_DPVolatilityClassId As String = "6EC4FF82-748D-43D4-B338-A8F59FA6069D"
    Friend Const CCalc_DPVolatilityInterfaceId As String = "C61880F9-C9AC-49C1-90AE-302F637663FA"
    Friend Const CCalc_DPZigZagsClassId As String = "328F2B60-BFFD-4258-B22B-5A02DEDE1685"
    Friend Const CCalc_DPZigZagsInterfaceId As String = "86D4C57B-2676-4F0F-8AB6-DC25CE76AC1C"
    Friend Const CCalc_SeasonalityModuleClassId As String = "12759451-5BA2-43E1-A7BC-663977C78473"
    Friend Const CCalc_SeasonalityModuleInterfaceId As String = "A2FC6383-AD59-4B53-ACFE-5BA6068FC76F"
    Friend Const CCalc_SimpleMovAvgClassId As String = "6EC01EEA-042E-4036-97B4-C1C9349863B8"
    Friend Const CCalc_SimpleMovAvgInterfaceId As String = "2DEEDF5A-BDD1-4EC1-B9C3-3DE94135865F"

    Friend Const CCalc_PointAndFigureClassId As String = "CC9A28D5-69B9-4BB3-9028-8BAA16D0BDD7"
    Friend Const CCalc_PointAndFigureInterfaceId As String = "D3D9849B-94A9-4A0D-BD83-A98F59CBC973"

    Friend Const CCalc_EquityCurveClassId As String = "70A8E3CC-34C5-4BFF-961A-1B2069B729FC"
    Friend Const CCalc_EquityCurveInterfaceId As String = "C24F3CF5-614C-4E80-9960-175CAB91943B"

    Friend Const CCalc_OptionPLCurvesClassId As String = "52FA3447-49F3-4FC8-8EDF-E31020A26EA8"
    Friend Const CCalc_OptionPLCurvesInterfaceId As String = "6C5668EF-B332-43AE-8DC0-929BA414A140"
    ''' <summary>
    ''' These three pairs write some hex letters in lower case, so their text differs in case from
    ''' the other entries, although the GUID value a parser reads from them is unaffected by case.
    ''' </summary>
    Friend Const CCalc_DynamicTargetClassId As String = "7F33EBE0-DF34-4d35-A268-061553563D45"
    Friend Const CCalc_DynamicTargetInterfaceId As String = "98E46B9E-CFA1-4f36-B97F-EDF9292F3F4C"
    Friend Const CCalc_WildersPivotsClassId As String = "FFC22C43-21F4-4a4c-9D28-865F6029F26D"
    Friend Const CCalc_WildersPivotsInterfaceId As String = "564AF577-AA85-47b6-858B-7E49DB0C1F7B"

    Friend Const CSecurityClassId As String = "06066C07-5E17-4F49-B268-9371E25590AC"
    Friend Const CSecurityInterfaceId As String = "4064725D-96EB-4811-84FD-FBC798189957"

    ''' <summary>
    ''' Unlike the entries above, this identifier stands alone, with no class or interface partner.
    ''' </summary>
    Friend Const CSecurityEventID As String = "50580D7C-31C8-43CE-BEEC-24C7B311F3A0"

End Module
