' Holds GUID strings as compile-time constants: one named for the assembly, then one class id and
' one interface id for each of 25 graph names. Both lists follow the same order, so an entry's
' pair sits at the same position in the other list and shares its name stem. Every constant is
' Friend, so only code inside this assembly can read them. Most constants have no As clause, and a
' Const without one takes the type of its literal, here String, even under Option Strict On.
Option Explicit On
Option Strict On

Friend Module modGUIDs
    'Assembly:
    Friend Const ASSEMBLY_GUID = "80356FF7-38E7-44F8-962A-D5F4395D4C08"


    'Classes:
    Friend Const CDrawAlertClassId = "2DB97982-932A-4210-AE8B-CA21123D8C71"
    ''' <summary>
    ''' Each class id here has an interface id further down with the same name stem, such as
    ''' CDrawEights with CDrawEightsInterfaceId.
    ''' </summary>
    Friend Const CDrawEightsClassId = "76110B3F-6603-4FEE-9058-A9B1D5F110F8"
    Friend Const CDrawEquityCurveClassId = "74DA4619-01C9-4C15-8958-BF220BAC9D5F"
    Friend Const CDrawFulcrumClassId = "078D5353-1C34-4534-819F-27C9856AFD51"
    Friend Const CDrawRewardRiskClassId = "29E874FF-E887-42EA-BEA1-16CF39D09C45"
    Friend Const CDrawSignalClassId = "35595B02-3F85-4F33-8FE5-21902ED5E796"
    Friend Const CDrawStrategyFinderCurveClassId = "94D52D39-45E2-4D00-BB78-030C49B2E192"
    Friend Const CDrawTrendlineClassId = "D5BE193B-C92B-408B-99F6-6851145A854F"
    Friend Const COTGraphsLibClassId = "85A775C2-501E-47CA-AE3A-20C757AF6B84"
    Friend Const CSystemPlotClassId = "9DF04118-5670-4636-98B9-73486B9A3524"
    Friend Const CSystemPlotObjClassId = "EECA21D1-7666-43BC-9D52-CDD658F29F52"
    ''' <summary>
    ''' VB names are not case-sensitive, so the mixed Id and ID endings in this module do not change
    ''' how callers refer to these constants.
    ''' </summary>
    Friend Const CDrawRegressChannelClassID = "6E4D03A8-E27F-45C1-B71B-0FEAE7551F5A"
    Friend Const CDrawPitchforkClassId = "D7F2460C-F408-48C0-A438-6730F2A93EA5"
    Friend Const CDrawGannFanClassId = "DBAB6739-C9BF-49FE-816B-164DB691B277"
    Friend Const CDrawCycleLinesClassID = "9261AB56-5278-452A-8661-3A9F57FE87B3"
    Friend Const CDrawTironeLevelsClassID = "5B381E1E-D744-4595-9D15-02F9D573CB43"
    Friend Const CDrawFibonacciExtClassID = "B380E4B0-247A-4D07-83B9-6E47B0DE4DA3"
    Friend Const CDrawFibonacciArcClassID = "BAE6203D-2D18-4C45-8A97-7B9571689097"
    Friend Const CDrawEllipseClassID = "075B7988-2118-416E-9940-F9392AD18488"
    Friend Const CDrawRectangleClassID = "F53058F3-CE1E-483F-AAC3-47381A32E7FE"
    ''' <summary>
    ''' This is one of only two constants in the module with an explicit As String; the result is
    ''' the same String type the others infer.
    ''' </summary>
    Friend Const CDrawVLineClassID As String = "1A28706C-6A77-41F3-92CD-886079877E35"
    Friend Const CDrawParallelLinesClassID = "55D10A9D-F8AF-4DAF-BBC5-2D53919CBCEA"
    Friend Const CDrawArrowClassID = "02AB3907-DD0B-462E-91FD-7B5CA1A7614B"
    Friend Const CDrawOutsideRangeClassID = "689A2DAF-210E-4782-AC29-C2C010E1450D"
    ''' <summary>
    ''' This is the last of the 25 class ids; the interface list below has the same count and order.
    ''' </summary>
    Friend Const CDrawTargetClassID = "FC358478-CF59-4394-AD11-92E1D80A488C"

    'Interfaces:
    Friend Const CDrawAlertInterfaceId = "9665F74C-4AA1-4264-9E33-ADC048D4847B"
    ''' <summary>
    ''' Positions here match the class list one for one, from CDrawAlert down to CDrawTarget.
    ''' </summary>
    Friend Const CDrawEightsInterfaceId = "605BB92F-F240-4C02-91D6-F01DE3AB536B"
    Friend Const CDrawEquityCurveInterfaceId = "35FC39FF-0EB8-4A44-8303-90CA0D7CD9C3"
    Friend Const CDrawFulcrumInterfaceId = "AC2D1506-92E4-48EB-93CF-84102086A2FF"
    Friend Const CDrawRewardRiskInterfaceId = "43081F0B-7533-4C17-96FC-6BBB8CCD95B5"
    Friend Const CDrawSignalInterfaceId = "17B6777D-F142-46A0-BF62-51BFE1B4DA29"
    Friend Const CDrawStrategyFinderCurveInterfaceId = "3E42D901-FE05-4A37-84C1-EC463E35C185"
    Friend Const CDrawTrendlineInterfaceId = "9CC4D55C-6702-443B-B780-A381AA4B1E54"
    Friend Const COTGraphsLibInterfaceId = "37ECDCFB-C345-4439-9351-3776F1E76BD4"
    Friend Const CSystemPlotInterfaceId = "5E6402A4-6A6F-472E-8078-619FE5C44815"
    Friend Const CSystemPlotObjInterfaceId = "F53B4F86-F441-4959-9150-BC8AA6F64318"
    Friend Const CDrawRegressChannelInterfaceID = "9709B16A-34B9-4490-B7F3-374FBEFC8856"
    Friend Const CDrawPitchforkInterfaceId = "A939FA8B-7371-4178-9D01-9AB8684A13B3"
    Friend Const CDrawGannFanInterfaceId = "90E6A207-CB52-4F5C-9DB8-1BAD1D78B02F"
    Friend Const CDrawCycleLinesInterfaceId = "64636659-5E08-4682-AC93-CFB4FA898759"
    Friend Const CDrawTironeLevelsInterfaceId = "5335A02C-DA23-4123-8183-19DC98B1FB91"
    Friend Const CDrawFibonacciExtInterfaceId = "B2E799E2-AC48-4EF2-B1E6-73EBB8397E68"
    Friend Const CDrawFibonacciArcInterfaceID = "22E0529D-7443-4984-A52B-9ACD0D13A54C"
    Friend Const CDrawEllipseInterfaceID = "6D307590-E894-4389-A12A-3C24EEAB6237"
    Friend Const CDrawRectangleInterfaceID = "A8ECCEF8-CC0F-489B-918D-8C851CE556C0"
    ''' <summary>
    ''' Declared As String like its class counterpart, CDrawVLineClassID.
    ''' </summary>
    Friend Const CDrawVLineInterfaceID As String = "AE0B8143-F5D5-4B76-816E-EAEDC870E059"
    Friend Const CDrawParallelLinesInterfaceID = "3CF9BA16-4597-4EC7-98AF-FA168AAEFC9C"
    Friend Const CDrawArrowInterfaceID = "D909BFF8-29BB-4C0F-A0B8-65B4923476B4"
    Friend Const CDrawOutsideRangeInterfaceID = "0A8AC8D2-6DD5-4FD8-8247-F196A76FDC5D"
    ''' <summary>
    ''' Closes the interface list; a new graph class needs an entry in both lists.
    ''' </summary>
    Friend Const CDrawTargetInterfaceID = "BFCE3EF0-FBAA-420E-AA3C-5AE0DB3EB251"
End Module
