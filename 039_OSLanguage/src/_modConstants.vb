Option Strict On
Option Explicit On

Imports OSEditor
Imports EldeLin
Imports OSGraphs
Imports Microsoft.VisualBasic
Imports System.Drawing

''' <summary>
''' Marked non-CLS-compliant because the module name begins with an underscore.
''' </summary>
<CLSCompliant(False)> Public Module _modConstants

#Region " Module Declarations "

#Region " General Library Constants "

    'These constants should mirror exactly the constants declared in the _modConstants module in the VBALanguage project.

    ' STUDIES
    Public Const gsIndicatorLib As String = "OSIndi" 'CODE-TICK
    Public Const gsGMMA As String = "OSGMMA" 'CODE-TICK
    Public Const gsWELVOVEX As String = "OSWelvovex" 'CODE-TICK
    Public Const gsTrendBreak As String = "OSTrendBreak" 'CODE-TICK
    Public Const gsFVE As String = "OSFVE" 'CODE-TICK
    Public Const gsDarvas As String = "OSDBox" 'CODE-TICK
    Public Const gsTradability As String = "TradabilityIndex" 'CODE-TICK
    Public Const gsVolumeSys As String = "OSVolumeSystems" 'CODE-TICK
    Public Const gsARMSupport As String = "OSARMSupport" 'CODE-TICK
    Public Const gsSelretiaCCI As String = "OSSelretiaCCI" 'CODE-TICK
    Public Const gsCamPivot As String = "OSCamPivot" 'CODE-TICK
    Public Const gsTURTLE As String = "OSTurtle" 'CODE-TICK
    Public Const gsWaveTrader As String = "OSWaveTrader" 'CODE-TICK
    Public Const gsSeasonalityModule As String = "OSSeasonalityModule" 'CODE-TICK
    Public Const gsSeasonalityModuleTwo As String = "OSSeasonalityModuleTwo" 'CODE-TICK
    Public Const gsHurstCycleTrader As String = "OSHurstCycleTrader" 'CODE-TICK
    ''' <summary>
    ''' Constant names need not match their values: gsMarketProfile holds BrisaNex and gsVWAP
    ''' holds OSProfitBands. The string value is the library name, so renaming a constant does
    ''' not change which library it refers to.
    ''' </summary>
    Public Const gsMarketProfile As String = "BrisaNex" 'CODE-TICK
    Public Const gsMoneyZoneTwo As String = "BrisaNexTwo" 'CODE-TICK
    Public Const gsVolumeSystemsTwo As String = "OSVolumeSystemsTwo" 'CODE-TICK
    Public Const gsGuppyTwo As String = "OSGuppyTwo" 'CODE-TICK
    Public Const gsPairTrader As String = "OSPairTrader" 'CODE-TICK
    Public Const gsDynamicTarget As String = "OSDynamicTarget" 'CODE-TICK
    Public Const gsVWAP As String = "OSProfitBands" 'CODE-TICK
    Public Const gsOptionModuleTwo As String = "OSOptionSupportTwo" 'CODE-TICK
    Public Const gsAdvancedCycleTrader As String = "OSAdvancedCycleTrader" 'CODE-TICK
    Public Const gsTopGunTraining As String = "BradaTor" 'CODE-TICK
    Public Const gsOTUPatterns101 As String = "OSOTUPatterns101" 'CODE-TICK
    Public Const gsGapTrader As String = "OSGapTrader" 'CODE-TICK
    Public Const gsIntrinsicTrend As String = "OSIntrinsicTrend" 'CODE-TICK
    Public Const gsIchiCloud As String = "OSIchiCloud" 'CODE-TICK
    Public Const gsSnapAnalyzer As String = "OSSnapAnalyzer" 'CODE-TICK
    Public Const gsAdvancedCycleTraderTwo As String = "OSAdvancedCycleTraderTwo" 'CODE-TICK
    Public Const gsRS1 As String = "OSRS1" 'CODE-TICK
    Public Const gsSecretSauce As String = "OSSecretSauce" 'CODE-TICK
    Public Const gsFibonacciTrader As String = "OSFibonacciTrader" 'CODE-TICK
    Public Const gsMoneyZoneThree As String = "BrisaNexThree" 'CODE-TICK
    Public Const gsTradeScope As String = "OSTradeScope" 'CODE-TICK
    Public Const gsMVX15 As String = "OSMVX15" 'CODE-TICK
    Public Const gsUltimateIndicatorSuite As String = "OSUltimateIndicatorSuite" 'CODE-TICK
    Public Const gsFusedMomentum As String = "OSVelroniaRSI" 'CODE-TICK
    Public Const gsSqueezeTrader As String = "OSSqueezeTrader" 'CODE-TICK
    Public Const gsiZones As String = "OSiZones" 'CODE-TICK
    Public Const gsUltimateIndicatorSuiteTwo As String = "OSUltimateIndicatorSuiteTwo" 'CODE-TICK
    Public Const gsVortex As String = "OSVortex" 'CODE-TICK
    Public Const gs12Days As String = "OS12Days" 'CODE-TICK
    Public Const gsVATS As String = "OSVATS" 'CODE-TICK
    Public Const gsMarketPulse As String = "OSMarketPulse" 'CODE-TICK
    Public Const gsPatternsSystemsSeven As String = "OSPatternSystemsSeven" 'CODE-TICK
    Public Const gsRhino As String = "OSRhinoSuite" 'CODE-TICK
    Public Const gsHRS As String = "OSHarnessRelativeStrength" 'CODE-TICK
    Public Const gsGatorTrader As String = "OSGatorTrader" 'CODE-TICK
    Public Const gsRSBoost As String = "OSATMRSBoost" 'CODE-TICK
    Public Const gsCAW As String = "OSCatchAWave" 'CODE-TICK
    Public Const gsT21 As String = "OST21" 'CODE-TICK
    Public Const gsRhinoTwo As String = "OSRhinoSuiteTwo" 'CODE-TICK
    Public Const gsVBX4 As String = "OSVBX4" 'CODE-TICK

#End Region

#End Region

End Module
