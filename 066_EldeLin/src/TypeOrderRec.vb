Imports System.Runtime.InteropServices

''' <summary>
''' VariantBool fields marshal as a 2-byte VARIANT_BOOL with True as -1. Structures marked Bool use
''' a 4-byte BOOL instead.
''' </summary>
<Guid("30185A0A-F414-4A52-947E-7156A3C4BE11")> _
    Public Structure TypeOrderRec
    'for information only
    'required in orders reports for strategies
    public lSigEntryRec As Integer          'Rec of sigator of entry
    public lSigEntryTBO As Integer          'TBO of sig entry
    public nSigEntryMask As Integer         'Pmask of sig entry - can be different than MASK_ENTRY
    public lSigEntrySigIndex As Integer     'DST index of sig entry
    public lSigExitRec As Integer			'Rec of sig  for filled static exit order
    public lSigExitTBO As Integer           'TBO of sig for exit - can be different than TBO_EXIT
    public lSigExitSigIndex As Integer      'DST index of sig for exit
    public nSigExitMask As Integer			'PMask of exit signature

    'cleaned data - cleaned of all backslashes
    'those are the points to look at to evaluate trades, instead of looking at sig details, Signal of Index,
    'parameters, etc... (big time saver for someone)
    public lEntryTBO As Integer
    public lEntrySigIndex As Integer        'cleaned - signal of index for TBO of entry is stored here
    public nEntryMask As Integer
    public lExitTBO As Integer
    public lExitSigIndex As Integer         'cleaned - DST of exit signal is stored here
    public nExitMask As Integer
    ''' <summary>
    ''' This is a plain Integer, so nothing limits it to the three methods listed.
    ''' </summary>
    public nEntryExecution As Integer       'Order execution method (MarketOnClose, MarketOnOpen, OnStopOrLimit)

    <MarshalAs(UnmanagedType.VariantBool)> public bMechanical As Boolean           'required for sAutoExitNoMechanicalExit in CPODBase
    <MarshalAs(UnmanagedType.VariantBool)> Public bLong As Boolean
End Structure
