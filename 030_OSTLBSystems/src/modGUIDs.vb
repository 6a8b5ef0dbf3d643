''' <summary>
''' Holds GUID strings for the assembly and for class and interface pairs: the patterns library and
''' the candle, Fibonacci, gap, saucer, volume, trendline, consolidation and support/resistance
''' pattern classes. The constants are Friend, so only code in this assembly can read them. Each
''' class constant is paired with an interface constant of the same pattern name.
''' </summary>
Module modGUIDs
#Region " Assembly & Class & Interface GUIDs "
	Friend Const ASSEMBLY_GUID As String = "DD85173A-2704-440C-833A-31C05A0EE919"
	' Patterns lib
	Friend Const CPatternsLibClassId As String = "C87D48EE-72FA-4504-9BEE-F78ADA4DE1C6"
	Friend Const CPatternsLibInterfaceId As String = "CF8AE3E0-66A3-4BD7-893A-FFE7DF604698" 
	' Pattern classes - candle
    Friend Const CPatternCandleClassId As String = "766579C9-C9F5-4B48-8D05-02F3873DECE7"
    Friend Const CPatternCandleInterfaceId As String = "D505A386-9384-4045-927F-CAFE154E90AB"
    ' Pattern classes - fibonacci
    Friend Const CPatternFibonacciClassId As String = "777E3FCE-6D23-4719-89A0-13DB6C9D2D98"
	Friend Const CPatternFibonacciInterfaceId As String = "84AECA5E-9A05-49E3-99C7-9464B775512C"
	Friend Const CPatternGapClassId As String = "024477E7-CA3E-452C-A85A-00ED1391704A"
	Friend Const CPatternGapInterfaceId As String = "08CEB54D-2C80-4A98-A553-B666D3DB6E85"
	
	Friend Const CPatternSaucerClassId As String = "BEAE27A6-17CD-4490-BFD9-6491F788D174"
	Friend Const CPatternSaucerInterfaceId As String = "9B583949-B6B8-4655-A8D9-2EA5532B365F"
	
	Friend Const CPatternVolumeClassId As String = "59B5BDD6-D912-433C-8748-21FB46395554"
	Friend Const CPatternVolumeInterfaceId As String = "FB4B79EF-5F7E-4923-A00F-72D481ACB956"
	Friend Const CPatternTrendlinesClassId As String = "C532320B-9CAB-4C48-940E-93B4267569E0"
	Friend Const CPatternTrendlinesInterfaceId As String = "C4C06758-0729-4C16-B79C-6556D4B50BF3"
	' Consolidations
	Friend Const CPatternConsolidationsClassId As String = "C6DE732F-1E17-4A11-92E8-6FDF483BA09A"
	Friend Const CPatternConsolidationsInterfaceId As String = "278FC335-900E-4FAB-8310-B4CA0B3AF67D"
	
	Friend Const CPatternSupportResistanceClassId As String = "81640A1E-1768-4EB4-BE26-8783EA1BC894"
	Friend Const CPatternSupportResistanceInterfaceId As String = "1E6942B8-1A73-412F-93BA-B52028922897"
#End Region
	
End Module
