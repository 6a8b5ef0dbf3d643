' Declares the contracts the program works through: display settings, a generic integer callback,
' INI-style settings storage, indicators, an indicator math library, market data loading and
' saving, measures, and mouse-pointer control. Each interface carries a fixed Guid, so COM clients
' bind to a stable identity no matter which class implements it. Data moves mostly as parallel
' Single arrays passed ByRef. INSLoadSave.LoadData hands back date, open, high, low, close, volume
' and open-interest arrays. INSIndicatorLib functions take arrays like these and write results
' into caller-supplied output arrays. INSIndicator and INSMeasure receive an INSDP and an
' INSIndicatorLib on each call, so they hold no reference to either between calls.
Option Explicit

Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.Drawing

Imports System
Imports System.Collections.Generic

Imports System.Windows.Forms
Imports System.Xml.Serialization
Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Security.Cryptography

''' <summary>
''' The Guid fixes the COM identity of this interface. If it is changed, or members are reordered or
''' inserted, COM clients built against the existing layout can no longer call it correctly. Each
''' member takes a section name and an item name plus a default of the same type as the result, so
''' every call site supplies its own fallback value.
''' </summary>
<Guid("B18F954F-6572-4A2E-B138-D79F04C4EAAD")> _
Public Interface INSDisplaySettings

    ''' <summary>
    ''' Both the fallback and the result are Short, so a stored width passes through without
    ''' widening.
    ''' </summary>
    Function LineWidth(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineWidth As Short) As Short
    ''' <summary>
    ''' The default is declared as Integer and the result as System.Int32. In VB.NET these are the
    ''' same 32-bit type, so a color value round-trips with no conversion.
    ''' </summary>
    Function LineColor(ByVal sSection As String, ByVal sItem As String, ByVal lDefaultColor As Integer) As System.Int32
    ''' <summary>
    ''' The fallback and the result share the enuLineStyle type, so callers get back a value they
    ''' can compare directly against that enumeration.
    ''' </summary>
    Function LineStyle(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineStyle As enuLineStyle) As enuLineStyle

End Interface
''' <summary>
''' A one-method callback contract. The implementer learns which event happened only from the
''' integer passed in, so the registering side and the calling side must agree on what each ID
''' means.
''' </summary>
<Guid("DB24DC26-19D0-465F-A210-E51282897757")> _
Public Interface INSGenericCallback


    ''' <summary>
    ''' nID is the only data delivered. Any context beyond it has to live in the implementing object
    ''' itself.
    ''' </summary>
    Sub MyCallback(ByVal nID As Integer)

End Interface
''' <summary>
''' INSINI provides the interface for simple INI settings persistance.
'''
''' This module would be used to save INI settings to a local project dir or for VB60 applications.
''' Otherwise, you can use CINI as a regular class and leave this interface behind for VB60.
''' </summary>
<Obsolete("Please use CINI directly. INSINI is only meant to be used in VB60!"), Guid("AD5A33A1-2428-4302-9B10-A1CDDCBF2D1D")> _
Public Interface INSINI

    ''' <summary>
    ''' This is the only member of the section/item group that receives a storage target, a DAO
    ''' database and a path. The Save and Load pairs below carry neither, so they depend on whatever
    ''' this call set up.
    ''' </summary>
    Sub Initialize(ByVal oDB As dao.Database, ByVal sPath As String)
    ''' <summary>
    ''' Removes a whole section by name. DeleteItem, just below, removes one item inside a section.
    ''' </summary>
    Sub DeleteSection(ByVal sSection As String)
    ''' <summary>
    ''' Needs both section and item, matching the keys that the Save and Load pairs use.
    ''' </summary>
    Sub DeleteItem(ByVal sSection As String, ByVal sItem As String)
    ''' <summary>
    ''' Declared here as an ordinary member; the interface does not inherit IDisposable. A VB Using
    ''' block therefore cannot manage an INSINI reference, and callers must call Dispose themselves.
    ''' </summary>
    Sub Dispose()
    ''' <summary>
    ''' Saves a DateTime under the section/item key. LoadDate reads it back with the same key.
    ''' </summary>
    Sub SaveDate(ByVal sSection As String, ByVal sItem As String, ByVal dData As System.DateTime)
    ''' <summary>
    ''' The caller's default is the fallback value, so it must already be a usable DateTime rather
    ''' than a marker meaning "none".
    ''' </summary>
    Function LoadDate(ByVal sSection As String, ByVal sItem As String, ByVal dDefaultData As System.DateTime) As System.DateTime
    ''' <summary>
    ''' String counterpart of the date pair, keyed the same way.
    ''' </summary>
    Sub SaveString(ByVal sSection As String, ByVal sItem As String, ByVal sData As String)
    ''' <summary>
    ''' The default is returned as the fallback, so callers that need to tell "missing" from
    ''' "stored" must pass a default that cannot occur as real data.
    ''' </summary>
    Function LoadString(ByVal sSection As String, ByVal sItem As String, ByVal sDefaultData As String) As String
    ''' <summary>
    ''' Boolean counterpart of the keyed Save/Load pairs.
    ''' </summary>
    Sub SaveBoolean(ByVal sSection As String, ByVal sItem As String, ByVal bData As Boolean)
    ''' <summary>
    ''' Because a Boolean has only two values, any default a caller passes is indistinguishable from
    ''' a stored value of that same value.
    ''' </summary>
    Function LoadBoolean(ByVal sSection As String, ByVal sItem As String, ByVal bDefaultData As Boolean) As Boolean
    ''' <summary>
    ''' Despite the name, the value is Int32, not the 64-bit VB.NET Long. A value such as
    ''' 3,000,000,000 does not fit and cannot be passed in.
    ''' </summary>
    Sub SaveLong(ByVal sSection As String, ByVal sItem As String, ByVal nData As Int32)
    ''' <summary>
    ''' Takes an Int32 default and returns Integer, the same 32-bit type, so the pair is symmetric
    ''' with SaveLong.
    ''' </summary>
    Function LoadLong(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultData As Int32) As Integer
    ''' <summary>
    ''' Single-precision counterpart of the keyed Save/Load pairs.
    ''' </summary>
    Sub SaveSingle(ByVal sSection As String, ByVal sItem As String, ByVal fData As Single)
    ''' <summary>
    ''' Returns Single, so any value saved through SaveSingle carries at most Single precision.
    ''' </summary>
    Function LoadSingle(ByVal sSection As String, ByVal sItem As String, ByVal fDefaultData As Single) As Single
    ''' <summary>
    ''' Accepts any Object. The interface places no limit on which objects the implementation can
    ''' store.
    ''' </summary>
    Sub SaveBlob(ByVal sSection As String, ByVal sItem As String, ByVal oBlob As Object)
    ''' <summary>
    ''' Unlike the other Load members, the third argument is an Object named like the saved blob
    ''' rather than a typed default. Callers should not assume it acts as a fallback in the same
    ''' way.
    ''' </summary>
    Function LoadBlob(ByVal sSection As String, ByVal sItem As String, ByVal oBlob As Object) As Object
    ''' <summary>
    ''' Takes an explicit file path, unlike the keyed pairs above. This call targets the given INI
    ''' file directly instead of the storage established by Initialize.
    ''' </summary>
    Sub SaveStringToIniVB6(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sValue As String)
    ''' <summary>
    ''' Path-based counterpart of SaveStringToIniVB6. Like the other loads, it takes a default for
    ''' the value.
    ''' </summary>
    Function LoadStringFromIniVB6(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sDefault As String) As String
    ''' <summary>
    ''' Path-based like the VB6 pair, but typed as Boolean on both the default and the result.
    ''' </summary>
    Function LoadStringBooleanFromIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal bDefault As Boolean) As Boolean
    ''' <summary>
    ''' Writes a Boolean to the file at sPath. It is the counterpart of LoadStringBooleanFromIni and
    ''' uses the same path, section and item arguments.
    ''' </summary>
    Sub SaveStringBooleanToIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal bNewValue As Boolean)
    ''' <summary>
    ''' The destination DAO database is passed explicitly here rather than taken from Initialize.
    ''' The outcome comes back only as a Boolean, so a caller that needs failure details gets none
    ''' through this signature.
    ''' </summary>
    Function CopyTableDataFromExternalDB(ByVal dbDest As dao.Database, ByVal sTable As String, ByVal sSourceName As String, ByVal sSection As String) As Boolean

End Interface
''' <summary>
''' The contract for a pluggable indicator. Its data source and its math library are supplied on
''' each call rather than stored, so one instance can serve different INSDP objects in turn.
''' </summary>
<Guid("A6C0D67E-828E-48D1-B76C-87D4ED3D20A1")> _
Public Interface INSIndicator

    ''' <summary>
    ''' Read-only, so callers can branch on the kind of indicator without casting to a concrete
    ''' class.
    ''' </summary>
    ReadOnly Property IndicatorType() As enuIndicatorType
    ''' <summary>
    ''' All four collaborators arrive together: the data, the math library, the plot target, and the
    ''' signal line. The method returns nothing, so its only effects are on the objects it is given.
    ''' </summary>
    Sub Plot(ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByVal oPlot As IOTSystemPlot, ByVal oSignals As INSVoteLine)
    ''' <summary>
    ''' All three trailing arguments are ByRef outputs, including bSeperateArrays. The
    ''' implementation, not the caller, decides how the long and short arrays relate, so callers
    ''' should read the flag after the call before using the short array.
    ''' </summary>
    Function GetEntryFilterData(ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

End Interface
''' <summary>
''' The calling convention for the indicator math library. The first two arguments give a start
''' record and either a record count (lNumRec) or, further down, an end record (lEndRec). Input and
''' output arrays are all passed ByRef, so an implementation can ReDim an output and the caller sees
''' the new array. Most functions report their outcome as a Boolean, with results only in the output
''' arrays.
''' </summary>
<Guid("197128FB-0E8D-4A6F-86DA-D6C12B1DF5BD")> _
Public Interface INSIndicatorLib

    'Studies - Volume
    Function indAccumDist(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afAccumDist() As Single) As Boolean
    'Studies - Momentum
    Function indADX(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afADX() As Single, ByRef afADXR() As Single, ByRef afPlusDIp() As Single, ByRef afMinusDIp() As Single) As Boolean
    ''' <summary>
    ''' Takes only low and close arrays. Its mirror, indBullPower, takes high and close, and both
    ''' arguments are Single(), so passing the wrong series still compiles.
    ''' </summary>
    Function indBearPower(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afBearPower() As Single) As Boolean
    ''' <summary>
    ''' Same shape as indBearPower but with the high array. Keep the two in step when changing
    ''' either.
    ''' </summary>
    Function indBullPower(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afBullPower() As Single) As Boolean
    ''' <summary>
    ''' Matches indCCIDalriza argument for argument, so the two can be swapped at a call site
    ''' without any other change.
    ''' </summary>
    Function indCCI(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afCCI() As Single) As Boolean
    ''' <summary>
    ''' Differs from indCCI only in the period parameter's name (nPeriods rather than lPeriods); the
    ''' type is the same Integer.
    ''' </summary>
    Function indCCIDalriza(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal nPeriods As Integer, ByRef afCCI() As Single) As Boolean
    ''' <summary>
    ''' Has no period argument. This differs from indChaikinMoneyFlow, which takes lPeriods in third
    ''' position.
    ''' </summary>
    Function indChaikinOsc(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afChaikinOsc() As Single) As Boolean
    ''' <summary>
    ''' Takes a generic afValues input, so any Single series can be smoothed, including an output
    ''' array from another function here.
    ''' </summary>
    Function indExpMovAvg(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afExpMovAvg() As Single) As Boolean
    ''' <summary>
    ''' The single input is named afHigh, but it is just one Single series with two periods and one
    ''' output. indMACDHistogram takes a third period.
    ''' </summary>
    Function indMACD(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByRef afMACD() As Single) As Boolean
    ''' <summary>
    ''' The common one-input shape: close array, period count, one output array.
    ''' </summary>
    Function indMomentum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afMomentum() As Single) As Boolean
    ''' <summary>
    ''' The output parameter shares the name afAccumDist with indAccumDist. The name alone does not
    ''' tell the two results apart, so keep separate arrays for each.
    ''' </summary>
    Function indMoneyFlowIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByVal lPeriods As Integer, ByRef afAccumDist() As Single) As Boolean
    ''' <summary>
    ''' Has exactly the same signature as indNegVolumeIndex. Only the method name selects which
    ''' variant runs.
    ''' </summary>
    Function indNegVolumeIndexExp(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afNegVolume() As Single) As Boolean
    ''' <summary>
    ''' Has exactly the same signature as indPosVolumeIndex, so choose by method name.
    ''' </summary>
    Function indPosVolumeIndexExp(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afPosVolume() As Single) As Boolean
    ''' <summary>
    ''' Takes close and volume and returns one output. There is no period argument, so the result
    ''' depends only on the record range.
    ''' </summary>
    Function indOnBalanceVol(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOBVolume() As Single) As Boolean
    ''' <summary>
    ''' The one-input, one-period, one-output shape, like indMomentum.
    ''' </summary>
    Function indPriceRateOfChange(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afROC() As Single) As Boolean
    ''' <summary>
    ''' Besides the close series, it takes an Integer array, anTBO, as input and writes two outputs:
    ''' slope first, intercept second. Swapping the two output arrays still compiles.
    ''' </summary>
    Function indLeastSquaresFit(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef anTBO() As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afSlope() As Single, ByRef afIntercept() As Single) As Boolean
    ''' <summary>
    ''' Same argument shape as indPriceRateOfChange and indMomentum.
    ''' </summary>
    Function indRelStrengthIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afRSI() As Single) As Boolean
    ''' <summary>
    ''' The generic values-period-output shape, shared with indStdDev, indStdErrReg and indVariance.
    ''' </summary>
    Function indSimpleMovAvg(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afMovAvg() As Single) As Boolean
    ''' <summary>
    ''' Same shape as indSimpleMovAvg. Only the method selects the statistic.
    ''' </summary>
    Function indStdDev(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afStdDev() As Single) As Boolean
    ''' <summary>
    ''' Same shape as indStdDev, taking any Single series.
    ''' </summary>
    Function indStdErrReg(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afStdErr() As Single) As Boolean
    ''' <summary>
    ''' Takes three periods in the order K, slow K, D, followed by the K output and then the D
    ''' output. All are positional and share a type, so order mistakes compile.
    ''' </summary>
    Function indStochastic(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriodK As Integer, ByVal lPeriodKSlow As Integer, ByVal lPeriodD As Integer, ByRef afKPerc() As Single, ByRef afDPerc() As Single) As Boolean
    ''' <summary>
    ''' Identical signature to indTrixMomentum. Keep the pair consistent when changing either.
    ''' </summary>
    Function indTrix(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afTrix() As Single) As Boolean
    ''' <summary>
    ''' Same arguments as indTrix; it writes its own output array.
    ''' </summary>
    Function indTrixMomentum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afTrixMomentum() As Single) As Boolean
    ''' <summary>
    ''' Same shape as indStdDev and indStdErrReg.
    ''' </summary>
    Function indVariance(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afVariance() As Single) As Boolean
    ''' <summary>
    ''' lType is a plain Integer rather than an enumeration, so nothing in the signature limits
    ''' which values callers pass. It takes all four price arrays plus volume.
    ''' </summary>
    Function indVolAccumulation(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByVal lPeriods As Integer, ByVal lType As Integer, ByRef afVolAccumulation() As Single) As Boolean
    ''' <summary>
    ''' Two period counts, first and second, then one output. indPercentageVolumeOscillator has the
    ''' same signature.
    ''' </summary>
    Function indVolOsc(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afVolume() As Single, ByVal lPeriods1 As Integer, ByVal lPeriods2 As Integer, ByRef afVolOsc() As Single) As Boolean
    ''' <summary>
    ''' The values-period-output shape, like the other moving averages here.
    ''' </summary>
    Function indWeightedMovAvg(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afWeightedMovAvg() As Single) As Boolean
    ''' <summary>
    ''' The high-low-close-period-output shape, shared with indCCI.
    ''' </summary>
    Function indWillR(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afWILLR() As Single) As Boolean
    ''' <summary>
    ''' Its outputs are Integer arrays of positions, not Single prices. indFibonacciRetracements
    ''' takes arrays of this same Integer type as inputs.
    ''' </summary>
    Function indZigZagOld(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal fPercentAdjusted As Single, ByRef anPeaks() As Integer, ByRef anValleys() As Integer) As Boolean
    'More Research
    Function indMin(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single) As Single
    ''' <summary>
    ''' Returns the value directly as a Single instead of a Boolean, so there is no separate failure
    ''' flag to check.
    ''' </summary>
    Function indMax(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single) As Single
    ''' <summary>
    ''' Returns a new Single array built from two inputs rather than writing into a caller-supplied
    ''' output array.
    ''' </summary>
    Function indMinArray(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues1() As Single, ByRef afValues2() As Single) As Single()
    ''' <summary>
    ''' Same shape as indMinArray, returning the array as the function result.
    ''' </summary>
    Function indMaxArray(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues1() As Single, ByRef afValues2() As Single) As Single()
    'Studies - Market Research
    Function indEaseOfMovement(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afVol() As Single, ByVal lNumPeriods As Integer, ByRef afEOM() As Single) As Boolean
    ''' <summary>
    ''' Same signature as indNegVolumeIndexExp. Only the name chooses between them.
    ''' </summary>
    Function indNegVolumeIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVol() As Single, ByRef afVI() As Single) As Boolean
    ''' <summary>
    ''' Same signature as indPosVolumeIndexExp.
    ''' </summary>
    Function indPosVolumeIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVol() As Single, ByRef afVI() As Single) As Boolean
    ''' <summary>
    ''' Uses lNumPeriods rather than lPeriods for the period count.
    ''' </summary>
    Function indVolumePriceTrend(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVol() As Single, ByVal lNumPeriods As Integer, ByRef afVPT() As Single) As Boolean
    'Studies - Traders Journal
    Function indVolatilityBreakout(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriodsATR As Integer, ByVal lPeriodsMedian As Integer, ByRef afVolatilityBreak() As Single) As Boolean
    ''' <summary>
    ''' Takes a period count and a Single limit-move value. indSwingIndex takes the limit move but
    ''' no period count.
    ''' </summary>
    Function indAccumulationSwingIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByVal fLimitMove As Single, ByRef afAccSwingIndex() As Single) As Boolean
    ''' <summary>
    ''' One input series produces three outputs in the order up, down, oscillator. Callers must pass
    ''' three distinct arrays.
    ''' </summary>
    Function indAroonOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriod As Integer, ByRef afAroonUp() As Single, ByRef afAroonDown() As Single, ByRef afAroonOsc() As Single) As Boolean
    ''' <summary>
    ''' Takes all four price arrays and a period count.
    ''' </summary>
    Function indBalanceOfPower(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afBOP() As Single) As Boolean
    ''' <summary>
    ''' Uses only high and low arrays, with one period.
    ''' </summary>
    Function indChaikinVolatility(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lPeriod As Integer, ByRef afChaikinVolatility() As Single) As Boolean
    ''' <summary>
    ''' The close-period-output shape.
    ''' </summary>
    Function indDetrendedPriceOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriod As Integer, ByRef afDPO() As Single) As Boolean
    ''' <summary>
    ''' Takes close and volume with no period argument.
    ''' </summary>
    Function indForceIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afForceIndex() As Single) As Boolean
    ''' <summary>
    ''' Takes one period and writes upper then lower channel arrays. The Classic variant below adds
    ''' ATR periods and a width.
    ''' </summary>
    Function indKeltnerChannel(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afKeltnerChUp() As Single, ByRef afKeltnerChDown() As Single) As Boolean
    ''' <summary>
    ''' Extends indKeltnerChannel with lATRPeriods and a Single fWidth placed before the outputs,
    ''' keeping the same upper-then-lower output order.
    ''' </summary>
    Function indKeltnerChannelClassic(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByVal lATRPeriods As Integer, ByVal fWidth As Single, ByRef afKeltnerChUp() As Single, ByRef afKeltnerChDown() As Single) As Boolean
    ''' <summary>
    ''' Takes three periods in order plus a generic afValues input, compared with indMACD's two
    ''' periods.
    ''' </summary>
    Function indMACDHistogram(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByVal lPeriod3 As Integer, ByRef afMACDValues() As Single) As Boolean
    ''' <summary>
    ''' Takes high and low only, with no period count.
    ''' </summary>
    Function indMedianPrice(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afMedianPrice() As Single) As Boolean
    ''' <summary>
    ''' Same signature as indVolOsc. Only the method selects the formula.
    ''' </summary>
    Function indPercentageVolumeOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afVolume() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByRef afPercentageVolOsc() As Single) As Boolean
    ''' <summary>
    ''' The short period comes before the long one. Both are Integer, so reversing them compiles.
    ''' </summary>
    Function indPriceOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriodShort As Integer, ByVal lPeriodLong As Integer, ByRef afPriceOscillator() As Single) As Boolean
    ''' <summary>
    ''' Takes two periods, the main one and then the standard-deviation one.
    ''' </summary>
    Function indRelativeVolatilityIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByVal lStdDevPeriods As Integer, ByRef afRVI() As Single) As Boolean
    ''' <summary>
    ''' Like indAccumulationSwingIndex but without the period count.
    ''' </summary>
    Function indSwingIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal fLimitMove As Single, ByRef afSwingIndex() As Single) As Boolean
    ''' <summary>
    ''' Two periods in the order first, second.
    ''' </summary>
    Function indTradingChannelIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByRef afTCI() As Single) As Boolean
    ''' <summary>
    ''' The major period precedes the minor one.
    ''' </summary>
    Function indTrendIntensityIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lMajorPeriod As Integer, ByVal lMinorPeriod As Integer, ByRef afTII() As Single) As Boolean
    ''' <summary>
    ''' Input is named afPrice and is a single series.
    ''' </summary>
    Function indTriangularMovingAverage(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afPrice() As Single, ByVal lPeriod As Integer, ByRef afTMA() As Single) As Boolean
    ''' <summary>
    ''' Takes high, low and close arrays, with no period count.
    ''' </summary>
    Function indTypicalPrice(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afTypicalPrice() As Single) As Boolean
    ''' <summary>
    ''' Three periods in order, with one output.
    ''' </summary>
    Function indUltimateOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByVal lPeriod3 As Integer, ByRef afUltimateOsc() As Single) As Boolean
    ''' <summary>
    ''' The close-period-output shape.
    ''' </summary>
    Function indVerticalHorizontalFilter(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriod As Integer, ByRef afVHF() As Single) As Boolean
    ''' <summary>
    ''' The high-low-close-period-output shape.
    ''' </summary>
    Function indVolatilityRatio(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriod As Integer, ByRef afVolatilityRatio() As Single) As Boolean
    ''' <summary>
    ''' The volatility period precedes the moving-average period.
    ''' </summary>
    Function indVolatilityPriceRatio(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lVolPeriods As Integer, ByVal lMAPeriods As Integer, ByRef afVolatilityPriceRatio() As Single) As Boolean
    ''' <summary>
    ''' The high-low-close-period-output shape.
    ''' </summary>
    Function indWildersVolatility(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriod As Integer, ByRef afWVI() As Single) As Boolean
    ''' <summary>
    ''' The price-period-output shape.
    ''' </summary>
    Function indZeroLagExponentialMovingAverage(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afPrice() As Single, ByVal lPeriod As Integer, ByRef afZEMA() As Single) As Boolean
    ' Studies - Others?
    Function indHighestHigh(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByVal lPeriods As Integer, ByRef afHighestHigh() As Single) As Boolean
    ''' <summary>
    ''' Uses nStartRec and nNumRec instead of the l prefix and takes no period argument.
    ''' </summary>
    Function indHistoricalVolatility(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afClose() As Single, ByRef afHistoricalVolatility() As Single) As Boolean
    ''' <summary>
    ''' Thirteen positional arguments. fValue is read together with nUnits (an enuPriceUnit) and
    ''' lATRPeriods. The two Boolean flags choose whether up gaps, down gaps, or both are counted.
    ''' The counts come back in a Single array, not an Integer array.
    ''' </summary>
    Function indGapCounter(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByVal fValue As Single, ByVal nUnits As enuPriceUnit, ByVal lATRPeriods As Integer, ByVal bCountGapUp As Boolean, ByVal bCountGapDown As Boolean, ByRef afCount() As Single) As Boolean
    ''' <summary>
    ''' Mirror of indHighestHigh for the low series.
    ''' </summary>
    Function indLowestLow(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afLow() As Single, ByVal lPeriods As Integer, ByRef afLowestLow() As Single) As Boolean
    'New..Promising
    Function indBeta(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal lPeriods As Integer, ByRef afTargetClose() As Single, ByRef afReferenceClose() As Single, ByRef afBeta() As Single) As Boolean
    ''' <summary>
    ''' The four outputs have generic names, afDest1 to afDest4. Their meaning depends only on
    ''' position, so callers must keep the order exactly.
    ''' </summary>
    Function indBollingerBands(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByVal fDeviations As Single, ByRef afDest1() As Single, ByRef afDest2() As Single, ByRef afDest3() As Single, ByRef afDest4() As Single) As Boolean
    ''' <summary>
    ''' The high-low-close-period-output shape.
    ''' </summary>
    Function indChoppiness(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afChoppiness() As Single) As Boolean
    ''' <summary>
    ''' Like indBeta, it puts the period count (and here nUnitType) before the arrays, then target
    ''' and reference. Swapping the target and reference arrays still compiles.
    ''' </summary>
    Function indRelativeStrength(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal lPeriods As Integer, ByVal nUnitType As enuUnitType, ByRef afTargetClose() As Single, ByRef afReferenceClose() As Single, ByRef afRelativeStrength() As Single) As Boolean
    ''' <summary>
    ''' Takes one input and one output, with no period argument.
    ''' </summary>
    Function indRunningAveragePrice(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afRunAvgPrice() As Single) As Boolean
    ''' <summary>
    ''' Takes three Integer settings in order: regression periods, smoothing periods, offset.
    ''' Outputs come lower, mid, upper.
    ''' </summary>
    Function indStandardErrorBands(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afPrice() As Single, ByVal lLRPeriods As Integer, ByVal lSmoothingPeriods As Integer, ByVal lOffSet As Integer, ByRef afLower() As Single, ByRef afMid() As Single, ByRef afUpper() As Single) As Boolean
    ''' <summary>
    ''' Same signature as indLinearRegressionLine, down to the output name.
    ''' </summary>
    Function indLinearRegressionCurve(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByVal lPeriods As Integer, ByRef afLinRegCurve() As Single) As Boolean
    ''' <summary>
    ''' Same signature as indLinearRegressionCurve. Only the method name distinguishes them.
    ''' </summary>
    Function indLinearRegressionLine(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByVal lPeriods As Integer, ByRef afLinRegCurve() As Single) As Boolean
    ''' <summary>
    ''' Adds a moving-average period after the regression period.
    ''' </summary>
    Function indLinearRegressionMovingAverage(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByVal lPeriods As Integer, ByVal lMAPeriods As Integer, ByRef afLinRegMA() As Single) As Boolean
    ''' <summary>
    ''' The regression period, then two moving-average periods, in that order.
    ''' </summary>
    Function indLinearRegressionSlopeHistogram(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByVal lPeriods As Integer, ByVal lMAPeriods1 As Integer, ByVal lMAPeriods2 As Integer, ByRef afLinRegSlopeHist() As Single) As Boolean
    ''' <summary>
    ''' Mixes types: margin and price factor are Double, commission is Single. Passing the values in
    ''' the wrong slots may still compile through implicit conversion.
    ''' </summary>
    Function indCommoditySelectionIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal dMargin As Double, ByVal dPriceFactor As Double, ByVal lPeriods As Integer, ByVal fCommission As Single, ByRef afCommSelIndex() As Single) As Boolean
    ''' <summary>
    ''' The input order is close, high, low, which differs from the high-low-close order used by
    ''' most functions here.
    ''' </summary>
    Function indDonchianChannelDirection(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lPeriods As Integer, ByVal lOffset As Integer, ByRef afDirection() As Single) As Boolean
    ''' <summary>
    ''' Takes a period and an offset, then writes high-result then low-result arrays.
    ''' </summary>
    Function indDonchianChannels(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lPeriods As Integer, ByVal lOffset As Integer, ByRef afHighResult() As Single, ByRef afLowResult() As Single) As Boolean
    ''' <summary>
    ''' lStdDevs is an Integer. Only whole values can be passed.
    ''' </summary>
    Function indInertia(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lRVIPeriods As Integer, ByVal lStdDevs As Integer, ByVal lMovAvgPeriods As Integer, ByRef afInertia() As Single) As Boolean
    ''' <summary>
    ''' Takes high, low and volume with no period count.
    ''' </summary>
    Function indMarketFacilitationIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afVolume() As Single, ByRef afMarketFacIndex() As Single) As Boolean
    ''' <summary>
    ''' The moving-average period comes before the mass-index period.
    ''' </summary>
    Function indMassIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lMAPeriods As Integer, ByVal lMIPeriods As Integer, ByRef afMassIndex() As Single) As Boolean
    ''' <summary>
    ''' Takes three periods: fast, slow, efficiency.
    ''' </summary>
    Function indMovingAverageAdaptive(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afPrice() As Single, ByVal lFastPeriods As Integer, ByVal lSlowPeriods As Integer, ByVal lEffPeriods As Integer, ByRef afMovAvgAdapt() As Single) As Boolean
    ''' <summary>
    ''' Works on high and low rather than close. The above and below percentages are separate
    ''' Singles, so the envelope can be asymmetric.
    ''' </summary>
    Function indMovingAverageEnvelope(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lMAPeriods As Integer, ByVal lOffset As Integer, ByVal fPctAbove As Single, ByVal fPctBelow As Single, ByRef afEnvHigh() As Single, ByRef afEnvLow() As Single) As Boolean
    ''' <summary>
    ''' The data-period-output shape.
    ''' </summary>
    Function indMovingSum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByVal lPeriods As Integer, ByRef afMovingSum() As Single) As Boolean
    ''' <summary>
    ''' The step and maximum values are Singles passed in that order.
    ''' </summary>
    Function indParabolicSAR(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal fSARStep As Single, ByVal fSARMax As Single, ByRef afParabolicSAR() As Single) As Boolean
    ''' <summary>
    ''' The minimum look-back precedes the maximum. There are three outputs: high, low, sum.
    ''' </summary>
    Function indRandomWalk(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lLBMin As Integer, ByVal lLBMax As Integer, ByRef afRWIHigh() As Single, ByRef afRWILow() As Single, ByRef afRWISum() As Single) As Boolean
    ''' <summary>
    ''' Takes high, low and close with no period argument.
    ''' </summary>
    Function indTrueRange(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afTrueRange() As Single) As Boolean
    ''' <summary>
    ''' A single Single percent is shared by both outputs.
    ''' </summary>
    Function indPriceEnvelopes(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lPeriods As Integer, ByVal fPercent As Single, ByRef afHighResult() As Single, ByRef afLowResult() As Single) As Boolean
    ''' <summary>
    ''' Uses high and low only.
    ''' </summary>
    Function indTradingRange(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afTradingRange() As Single) As Boolean
    ''' <summary>
    ''' Adds the close array to indTradingRange's inputs.
    ''' </summary>
    Function indTradingRangeToClose(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afTradingRange() As Single) As Boolean
    ''' <summary>
    ''' Takes high, low and close with no period count.
    ''' </summary>
    Function indWeightedClose(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afWeightedClose() As Single) As Boolean
    ''' <summary>
    ''' The peak and valley inputs are Integer arrays, the same type that indZigZagOld writes. It
    ''' writes five outputs, whose order must match exactly.
    ''' </summary>
    Function indFibonacciRetracements(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef anPeaks() As Integer, ByRef anValleys() As Integer, ByRef afUpperLevel() As Single, ByRef afLowerLevel() As Single, ByRef afThreeEights() As Single, ByRef afFourEights() As Single, ByRef afFiveEights() As Single) As Boolean
    ''' <summary>
    ''' Takes lPeriods before the arrays, and writes slope then regression outputs.
    ''' </summary>
    Function indLinearRegressionSlope(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal lPeriods As Integer, ByRef afClose() As Single, ByRef afSLope() As Single, ByRef afLinRegression() As Single) As Boolean
    ''' <summary>
    ''' Takes lPeriods before the arrays, unlike indChaikinOsc, which has no period count.
    ''' </summary>
    Function indChaikinMoneyFlow(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal lPeriods As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVol() As Single, ByRef afChaikinMoney() As Single) As Boolean
    ''' <summary>
    ''' From here on most functions take lEndRec where earlier ones took lNumRec, so the second
    ''' argument should not be assumed to be a count. The period count comes third, before the
    ''' arrays.
    ''' </summary>
    Function indChandeMomentumOscillator(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afClose() As Single, ByRef afChandeMomentumOscillator() As Single) As Boolean
    ''' <summary>
    ''' Same signature as indDirectionalIndexPlus. Swapping the method names compiles and silently
    ''' changes the result.
    ''' </summary>
    Function indDirectionalIndexMinus(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afMinusDI() As Single) As Boolean
    ''' <summary>
    ''' Mirror of indDirectionalIndexMinus.
    ''' </summary>
    Function indDirectionalIndexPlus(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afPlusDI() As Single) As Boolean
    ''' <summary>
    ''' Takes two periods, then writes the oscillator and then a trigger series.
    ''' </summary>
    Function indForecastOscillator(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods1 As Integer, ByVal lPeriods2 As Integer, ByRef afClose() As Single, ByRef afForecastOscillator() As Single, ByRef afTrigger() As Single) As Boolean
    ''' <summary>
    ''' Takes four input arrays and two outputs, the oscillator followed by the trigger.
    ''' </summary>
    Function indKlingerOscillator(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afKlingerOscillator() As Single, ByRef afTrigger() As Single) As Boolean
    ''' <summary>
    ''' The start-end-period-input-output shape.
    ''' </summary>
    Function indTimeSeriesForecast(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afClose() As Single, ByRef afTimeSeriesForecast() As Single) As Boolean
    ''' <summary>
    ''' Returns a new Single array instead of a Boolean. The period comes before the values array.
    ''' </summary>
    Function indMovingMinimum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal lPeriods As Integer, ByRef afValues() As Single) As Single()
    ''' <summary>
    ''' Its count argument is named nNumRec. lLookBack follows the moving-average period.
    ''' </summary>
    Function indMACrossOverCount(ByVal lStartRec As Integer, ByVal nNumRec As Integer, ByRef afClose() As Single, ByVal lPeriod As Integer, ByVal lLookBack As Integer, ByRef afMAXOverCountValues() As Single) As Boolean
    ''' <summary>
    ''' Mirror of indMovingMinimum, returning the array directly.
    ''' </summary>
    Function indMovingMaximum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal lPeriods As Integer, ByRef afValues() As Single) As Single()
    ''' <summary>
    ''' Takes a period count. indCumulativeSum, below, has none.
    ''' </summary>
    Function indSummation(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afData() As Single, ByRef afSummation() As Single) As Boolean
    ''' <summary>
    ''' No period argument, so the whole range is accumulated.
    ''' </summary>
    Function indCumulativeSum(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afCumuSum() As Single) As Boolean
    ''' <summary>
    ''' The element-wise unary shape shared by most functions down to indTan: one input, one output.
    ''' </summary>
    Function indFracPortion(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afFraction() As Single) As Boolean
    ''' <summary>
    ''' The output is an Integer array, so callers must pass Integer() rather than Single().
    ''' </summary>
    Function indInteger(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef anInteger() As Integer) As Boolean
    ''' <summary>
    ''' Element-wise, one input and one output.
    ''' </summary>
    Function indLog(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afLog() As Single) As Boolean
    ''' <summary>
    ''' Element-wise, one input and one output.
    ''' </summary>
    Function indAbsoluteValue(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afAbsolute() As Single) As Boolean
    ''' <summary>
    ''' Element-wise, one input and one output.
    ''' </summary>
    Function indExponential(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afExp() As Single) As Boolean
    ''' <summary>
    ''' The exponent is a Double and comes before the arrays.
    ''' </summary>
    Function indRaiseToPower(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal dblPow As Double, ByRef afData() As Single, ByRef afResult() As Single) As Boolean
    ''' <summary>
    ''' No digits argument is declared, so callers cannot choose a rounding precision through this
    ''' signature.
    ''' </summary>
    Function indRoundTheArray(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afRound() As Single) As Boolean
    ''' <summary>
    ''' Takes a period count, unlike its element-wise neighbours.
    ''' </summary>
    Function indMidPoint(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afData() As Single, ByRef afMid() As Single) As Boolean
    ''' <summary>
    ''' Element-wise, one input and one output.
    ''' </summary>
    Function indNegateTheArray(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afNeg() As Single) As Boolean
    ''' <summary>
    ''' Element-wise, one input and one output.
    ''' </summary>
    Function indSquareRoot(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afSqRoot() As Single) As Boolean
    ''' <summary>
    ''' Element-wise, one input and one output.
    ''' </summary>
    Function indSine(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afSine() As Single) As Boolean
    ''' <summary>
    ''' Element-wise, one input and one output.
    ''' </summary>
    Function indCoSine(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afCoSine() As Single) As Boolean
    ''' <summary>
    ''' Element-wise, one input and one output.
    ''' </summary>
    Function indTan(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afTan() As Single) As Boolean
    ''' <summary>
    ''' The two-input shape used through indRemainder: data1, data2, output.
    ''' </summary>
    Function indAddArrays(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afAddition() As Single) As Boolean
    ''' <summary>
    ''' Argument order matters here, as data1 and data2 are not interchangeable the way they are for
    ''' addition.
    ''' </summary>
    Function indSubtractArrays(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afSubtract() As Single) As Boolean
    ''' <summary>
    ''' Same two-input shape as indAddArrays.
    ''' </summary>
    Function indMultiplyArrays(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afMultiply() As Single) As Boolean
    ''' <summary>
    ''' The order of data1 and data2 matters, as in subtraction.
    ''' </summary>
    Function indDivideArrays(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afDivide() As Single) As Boolean
    ''' <summary>
    ''' The order of data1 and data2 matters, as in subtraction.
    ''' </summary>
    Function indRemainder(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afMod() As Single) As Boolean
    ''' <summary>
    ''' The period comes before an Integer lType whose allowed values are not limited by any
    ''' enumeration.
    ''' </summary>
    Function indMode(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByVal lType As Integer, ByRef afData() As Single, ByRef afMode() As Single) As Boolean
    ''' <summary>
    ''' Element-wise, one input and one output.
    ''' </summary>
    Function indACoSine(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afACoSine() As Single) As Boolean
    ''' <summary>
    ''' Element-wise, one input and one output.
    ''' </summary>
    Function indASine(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afASine() As Single) As Boolean
    ''' <summary>
    ''' Element-wise, one input and one output.
    ''' </summary>
    Function indATan(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afATan() As Single) As Boolean
    ''' <summary>
    ''' Takes two inputs in the order data1, data2.
    ''' </summary>
    Function indATan2(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afATan2() As Single) As Boolean
    ''' <summary>
    ''' Element-wise, one input and one output.
    ''' </summary>
    Function indCoSineH(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afCoSineH() As Single) As Boolean
    ''' <summary>
    ''' Element-wise, one input and one output.
    ''' </summary>
    Function indSineH(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afSineH() As Single) As Boolean
    ''' <summary>
    ''' Element-wise, one input and one output.
    ''' </summary>
    Function indTanH(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afTanH() As Single) As Boolean
    ''' <summary>
    ''' The element-wise output is named afLogTen.
    ''' </summary>
    Function indLog10(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afLogTen() As Single) As Boolean
    ''' <summary>
    ''' Takes lNumRec, unlike its lEndRec neighbours. A Single range value precedes three outputs:
    ''' upper, lower, range.
    ''' </summary>
    Function indVolatilityBreakoutRange(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByVal fRange As Single, ByRef afUpper() As Single, ByRef afLower() As Single, ByRef afRange() As Single) As Boolean

End Interface
''' <summary>
''' Defines the interface for monitoring the one time download of historic and
''' intraday data. Different vendors and methods (Database, Flat Files, Proprietary DB) get
''' to implement routines based on this interface.
''' </summary>
<Guid("ECD2F167-9481-4719-ABD0-D2F0DF103D62")> _
Public Interface INSLoadSave

    ''' <summary>
    ''' Initialize and Terminate take no arguments. Neither is part of IDisposable, so callers must
    ''' pair them explicitly around use of the loader.
    ''' </summary>
    Sub Initialize()
    ''' <summary>
    ''' Must be called explicitly. The interface does not inherit IDisposable, so no Using block
    ''' will call it.
    ''' </summary>
    Sub Terminate()

    ''' <summary>
    ''' Provides access to the vendor Name
    ''' </summary>
    ReadOnly Property VendorName() As String

    ''' <summary>
    ''' Returns a flag as to whether this class should be seen as read only
    ''' or not. Vendors inserting variable data may have this flag set
    ''' to true.
    ''' </summary>
    ReadOnly Property [ReadOnly]() As Boolean

    ''' <summary>
    ''' Returns flag that indicates if the path is pointing to a specific
    ''' database file or a directory where the database files where downloaded to.
    ''' Examples for directory based vendor are E-Signal, Norgate Data, Forecast Express.
    ''' A User Database would be an example of a file based vendor
    ''' </summary>
    ReadOnly Property DirectoryBased() As Boolean

    ''' <summary>
    ''' Reports is the vendor product for the specific data type is installed
    ''' on this machine. If the bFuzzyAnswer flag is set to true, then
    ''' a vendor may anwer this question based on their product installation
    ''' rather than based on the product configuration for the specific
    ''' account.
    ''' </summary>
    Default ReadOnly Property IsInstalled(ByVal nSymbolType As enuSymbolType, ByVal bFuzzyAnswer As Boolean) As Boolean

    ''' <summary>
    ''' Returns the normalized Symbol for OTSymbol, sOTCountry and sOTExchange
    ''' </summary>
    Function VendorSymbol(ByVal sOTSymbol As String, ByVal sCountry As String, ByVal sOTExchange As String, ByVal nSymbolType As enuSymbolType) As String

    ''' <summary>
    ''' Returns true if the path sPath points to a folder that holds data.
    ''' Usually leaves sPath untouched, but may change to the actual folder that is relevant.
    ''' If set the sPath to an EMPTY string, then the user is prompted for the path.
    ''' Only if the user clicks ok will the function return TRUE.
    ''' </summary>
    Function ValidPath(ByVal sPath As String) As Boolean

    ''' <summary>
    ''' Provides access to the full path for data of a specific symbol.
    ''' Depending on the interface implementation this code could
    ''' point to either a file or a directory.
    ''' </summary>
    ReadOnly Property FullPath(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sPath As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String

    ''' <summary>
    ''' Reads in the data for sSymbol for timeperiod nPeriodicity with compression nCompression.
    ''' All data requires the date to be established. Minutes, Hourly, and Weekly data requires open price,
    ''' high, low, close and volume to be specified. Tick data usually requires only a time, a price
    ''' and a volume. To simplify coding, open, high and low are used to store the bid/ask prices,
    ''' close the actual trade price, volume the size of the trade.
    ''' Open interest is supported for all time frames.
    ''' The return parameter is the total records available for this symbol.
    ''' </summary>
    Function LoadData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sPath As String, ByVal nProfileMode As enuProfileMode, ByVal lMaxNumRec As Integer, ByVal dMarketDate As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, ByRef dLastUpdated As Date, ByRef dStartDateRequested As Date) As Integer

    ''' <summary>
    ''' Saves the data for sSymbol and sName for timeperiod nPeriodicity with compression nCompression.
    ''' All data requires the date to be established. Minutes, Hourly, and Weekly data requires open price,
    ''' high, low, close and volume to be specified. Tick data usually requires only a time, price
    ''' and volume to be saved. This simplifies coding by converting open=bid, high=bid, low=bid close=deal
    ''' price, volume=deal size.
    ''' </summary>
    Function SaveData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sName As String, ByVal sPath As String, ByVal nProfileMode As enuProfileMode, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bAppend As Boolean, ByVal lNumRec As Integer, ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, ByVal nBarsSaved As Integer, ByVal dStartDateRequested As Date) As Integer

    ''' <summary>
    ''' This method will delete data from a specific symbol. If bRefresh is set, then
    ''' the list of symbols is refreshed afterwards. This may get overwritten by vendors.
    ''' </summary>
    Sub DeleteSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sPath As String, ByVal nProfileMode As enuProfileMode, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bRefresh As Boolean)

    ''' <summary>
    ''' This method will delete ALL data for this vendor!
    ''' </summary>
    Sub DeleteAllData(ByVal nProfileMode As enuProfileMode)

    ''' <summary>
    ''' Returns an array of countries for which data exists.
    ''' </summary>
    Sub GetCountries(ByRef lNumCountries As Int16, ByRef asCountries() As String)

    ''' <summary>
    ''' Returns an array of the Symbol lists available in your Directory
    ''' </summary>
    Sub GetLists(ByVal nSymbolType As enuSymbolType, ByRef lNumLists As Integer, ByRef asLists() As String)

    ''' <summary>
    ''' Returns an array of symbols for a specific List and symbol type
    ''' </summary>
    Sub GetSymbols(ByVal sList As String, ByRef lNumSymbols As Integer, ByRef nNumFields As Short, ByRef asCaption() As String, ByRef anType() As enuFieldType, ByRef avInfo(,) As Object)

    ''' <summary>
    ''' Returns the symbol info for symbol sSymbol and back testing path sPath
    ''' </summary>
    Function GetSymbolInfo(ByVal sPath As String, ByVal sSymbol As String, ByRef tSymbolInfo As TypeSymbolInfo) As Boolean

    ''' <summary>
    ''' Refreshes the symbol list cache from disk.
    ''' </summary>
    Sub Refresh(ByVal nSymbolType As enuSymbolType)

    ''' <summary>
    ''' Asks the main symbol to provide access to alternative formats
    ''' </summary>
    Function GetOtherFormat(ByVal sFormatName As String) As INSLoadSave

    ''' <summary>
    ''' Returns a valid path for sDataPath based on vendor preference.
    ''' </summary>
    Function FindPathForSymbol(ByVal sDataPath As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As String

End Interface
''' <summary>
''' A pluggable measure. It exposes tunable parameters and thresholds, and its Transform call
''' receives the data and the indicator library on each call.
''' </summary>
<Guid("4C96C3E4-0264-4C6D-9A83-F8005A189DF1")> _
Public Interface INSMeasure

    ''' <summary>
    ''' Name and DisplayName are separate read-only strings. Code that matches on identity should
    ''' use Name, leaving DisplayName free to change for users.
    ''' </summary>
    ReadOnly Property Name() As String
    ''' <summary>
    ''' Read-only, with no setter.
    ''' </summary>
    ReadOnly Property DisplayName() As String
    ''' <summary>
    ''' A default indexed property, so in VB oMeasure(2) reads or writes parameter 2 without naming
    ''' Parameter. The index is a Short.
    ''' </summary>
    Default Property Parameter(ByVal nParameter As Short) As Single
    ''' <summary>
    ''' Read-only Single. Together with NegativeThreshold below, it gives a positive and a negative
    ''' bound.
    ''' </summary>
    ReadOnly Property PositiveThreshold() As Single
    ''' <summary>
    ''' Read-only Single, paired with PositiveThreshold.
    ''' </summary>
    ReadOnly Property NegativeThreshold() As Single
    ''' <summary>
    ''' fValue and fMaxValue are ByRef outputs, and bCalculateMaxValue is passed in alongside them.
    ''' Success comes back only through the Boolean result, so callers should check it before
    ''' reading the outputs.
    ''' </summary>
    Function Transform(ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByVal nEndRec As Integer, ByVal bCalculateMaxValue As Boolean, ByVal dLastTradeDate As Date, ByRef fValue As Single, ByRef fMaxValue As Single) As Boolean
    ''' <summary>
    ''' Not the IDisposable method, so callers must call it themselves.
    ''' </summary>
    Sub Dispose()

End Interface
''' <summary>
''' Central control of the mouse pointer, with string-keyed listener registration through AddNotify
''' and RemoveNotify.
''' </summary>
<Guid("DBB93576-989E-4558-810A-06EBB7477819")> _
Public Interface INSMouse

    ''' <summary>
    ''' Busy, Done, Reset and HourGlass take no arguments and return nothing. The resulting state
    ''' can be read back only through the properties.
    ''' </summary>
    Sub Busy()
    ''' <summary>
    ''' Named as the counterpart of Busy.
    ''' </summary>
    Sub Done()
    ''' <summary>
    ''' Parameterless. Its effect is not visible in the signature.
    ''' </summary>
    Sub Reset()
    ''' <summary>
    ''' Parameterless, like Busy.
    ''' </summary>
    Sub HourGlass()

    ''' <summary>
    ''' Uses the same enuMousePointers type as Pointer, so a default can be assigned straight to
    ''' Pointer.
    ''' </summary>
    Property DefaultMousePointer() As enuMousePointers
    ''' <summary>
    ''' A Windows Forms Cursor. INSMouseForm.MouseIcon is an IPictureDisp, so an icon cannot be
    ''' assigned between the two without conversion.
    ''' </summary>
    Property MouseIcon() As Cursor
    ''' <summary>
    ''' Read-write, using the same enumeration as DefaultMousePointer.
    ''' </summary>
    Property Pointer() As enuMousePointers
    ' these are drag and drop methods
    Property Dragging() As Boolean
    ''' <summary>
    ''' A read-write Boolean, declared next to Dragging.
    ''' </summary>
    Property DropSupported() As Boolean
    ''' <summary>
    ''' Registers a callback under sKey. Removal later needs only that key, so callers must keep it.
    ''' The signature does not say what happens with duplicate keys.
    ''' </summary>
    Sub AddNotify(ByVal oMouseCB As INSMouseCB, ByVal sKey As String)
    ''' <summary>
    ''' Takes only the key, not the callback object. The key alone identifies the registration.
    ''' </summary>
    Sub RemoveNotify(ByVal sKey As String)
    ''' <summary>
    ''' A read-write Boolean flag.
    ''' </summary>
    Property Locked() As Boolean

End Interface
''' <summary>
''' The listener contract used with INSMouse.AddNotify.
''' </summary>
<Guid("4E36AE9E-762D-49D5-BE66-D4862DCBB696")> _
Public Interface INSMouseCB

    ''' <summary>
    ''' The pointer arrives as an enuMousePointers value. Nothing else about the change is passed.
    ''' </summary>
    Sub UpdatePointer(ByVal nPointer As enuMousePointers)
End Interface
''' <summary>
''' Interface enables to port other cursor type over.
''' Basically adding icon compatibility for VB Forms 6
''' </summary>
<Guid("87103AE0-25D5-4C6F-87C3-8643926A5A73"), CLSCompliant(False)> _
Public Interface INSMouseForm

    ' Adds compatibility Icon Property for VB6 Forms
    Property MousePointer() As enuMousePointers
    ''' <summary>
    ''' An stdole.IPictureDisp rather than the Cursor used by INSMouse.MouseIcon. Code moving icons
    ''' between the two interfaces has to convert between these types.
    ''' </summary>
    Property MouseIcon() As stdole.IPictureDisp

End Interface
